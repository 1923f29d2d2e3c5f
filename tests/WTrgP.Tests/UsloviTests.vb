' Drives the program's price, condition, limit and point-of-sale screens the way a user would,
' then checks what the screens show afterwards and the stored-procedure calls recorded in
' Sql.Log(). A test opens a screen through Sql.VoEkran and types into fields with Vnesi,
' VnesiDatum or Odberi, or into grid cells with VnesiRed. It then clicks confirm or show, and
' either reopens the same key and reads the grid back with Redovi, or runs a report through
' Pregled or Pecati and reads its rows. Poraki gathers the texts of the program's messages during
' a run, and most tests require it to stay empty. The database behind Sql is shared by every test
' of the WTrgP collection, so several tests filter out rows that other seeds or tests add. The one
' test that changes configuration puts it back in a Finally block.
Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Prices and conditions per client: a client's price list typed into a-vnes_cenpokomint
''' is stored, found again on reopening and then gives a document's price for that client.
''' </summary>
<Collection("WTrgP")>
Public Class UsloviTests
    ''' <summary>
    ''' xUnit hands every test class of the WTrgP collection the same instance through the
    ''' constructor, so data one test saves stays visible to the others. Asserts that look at whole
    ''' row sets therefore filter out or tolerate foreign rows.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Passed to every VoEkran call and collects the texts of the program's messages, as the
    ''' refusal asserts further down show. xUnit builds a new class instance for each test, so each
    ''' test starts with this list empty, and most tests end by asserting it still is.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Focus comes first so that the later SelectNextControl moves focus away from this field.
        ' Leaving the field is what raises its Validating and Validated events; setting Text
        ' without a focus change would leave the value unvalidated.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments are forward, tab stops only, nested controls included and wrap at the end.
        ' The next tab stop takes focus even when this field is last in the tab order, so focus
        ' always leaves it.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Rows are counted from 1 here, as in Redovi, so Red = 2 is the grid's second row.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Moving onto the cell first makes that column's editing field, Polinja(i), the live
            ' editor, so the text set next goes into this cell. Koloni, Polinja and Vrednosti are
            ' read by the same index, and Koloni's length drives the loop.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Leaving the edited row for row 1 commits the last typed cell before anything else
        ' happens. When Red is 1 this only moves within the same row, which is why tests that type
        ' row 1 then move to row 2 themselves before confirming.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Pole(k, r) reads column k of row r for r from 1 to Items.Count. A row whose joined text
        ' is only separators, such as '||' for three empty cells, trims to empty and is dropped. A
        ' row with any filled cell keeps its empty columns, for example '001002|0|0'.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub CenovnikNaKomintentSeZacuvuvaIJaDavaCenataVoDokument()
        ' Pred holds the grid before typing and Posle the grid after saving and reopening. Both
        ' are filled inside the lambda and read only after VoEkran returns.
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Cena As Decimal, Rabat As Decimal
        ' The form opened from menu code a-vnes_cenpokomint is handed to the lambda as m, and all
        ' typing and reading happen while that form is open.
        Sql.VoEkran(Of WTrgP.MaskCenovnik)(Poraki, SqlStandIn.Meni("a-vnes_cenpokomint"),
            Sub(m)
                Vnesi(m, "txtKom", "000001")
                ' Per the assert, the client's stored list holds one row (001002 at 58, discount
                ' 2), so the new article goes into row 2.
                Pred = Redovi(m, "lstStavki", "art", "cena", "pop")
                VnesiRed(m, "lstStavki", 2, {"art", "cena", "pop"}, {"txtArt", "txtCena", "txtPopust"}, {"001001", "50", "3"})
                ' Confirm saves. Typing the client again reloads the list from the database, so
                ' Posle shows what was stored rather than what was still on screen.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtKom", "000001")
                Posle = Redovi(m, "lstStavki", "art", "cena", "pop")
                ' The price a document's line gets for this client (MaskDokrStavki, MaskNarStavki).
                Cena = WTrgP.UnvMater.CenaTendNajdi("001001", "000001", Date.Today, Rabat, False, "", "")
            End Sub)
        Assert.Empty(Poraki)
        ' Grid values come back with four decimals, '.0000' or ',0000' depending on the culture's
        ' separator, so both forms are removed: '001002|58.0000|2.0000' becomes '001002|58|2'.
        Assert.Equal({"001002|58|2"}, Pred.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        ' After reopening, the new 001001 is expected first, ahead of the seeded 001002, even
        ' though it was typed into row 2.
        Assert.Equal({"001001|50|3", "001002|58|2"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        ' The document price lookup for client 000001 on today's date must return the 50 just
        ' saved, and Rabat, passed into that call, must come back as the row's discount of 3. This
        ' shows the stored list is what documents read, not only this screen.
        Assert.Equal(50D, Cena)
        Assert.Equal(3D, Rabat)
        ' Only the start of the call is matched, so further arguments after @Sifra_art do not
        ' affect the check.
        Assert.Contains("EXEC SP_ZacuvajCenovnik @Sifra_Kup='000001', @Sifra_art='001001'", Sql.Log())
    End Sub

    ''' <summary>Runs a review screen on the grid ("Ekran") with the fields typed in order: its report's rows, the columns joined.</summary>
    Private Function Pregled(Of T As Form)(ByVal Otvori As Action, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        ' Filled inside the lambda. It stays Nothing, and Nothing is returned, if the lambda never
        ' runs.
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, Otvori,
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    ' Fields are typed in array order and each is validated on leaving. A field
                    ' whose handler depends on an earlier one must therefore come after it in
                    ' Polinja.
                    Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                ' btnEkran sends the report to an on-screen DataGrid, not to the viewer preview
                ' that Pecati reads.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Single throws if no report window or more than one is open, which is why the
                ' window is closed before the lambda ends.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Rows are read through the CurrencyManager for the grid's DataSource and
                ' DataMember, so they come in bound order. Each row's chosen columns are joined by
                ' spaces after '.0000' or ',0000' is stripped (58.0000 becomes 58), and rows of
                ' only spaces are dropped.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "").Replace(",0000", "")))).
                    Where(Function(r) r.Trim() <> "").ToArray()
                ' Closing the report keeps the next Single lookup, in this test or a later one,
                ' down to exactly one window.
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaCenovniciGoPrikazuvaCenovnikotNaKomintentot()
        ' Columns are read in the order given, so Redovi(0) reads as client, article, price,
        ' discount and catalogue price.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenPoKomint)(SqlStandIn.Meni("a-preg_cenpokomint"), {"txtKom", "txtArtOd"}, {"000001", "001002"}, "Sifra_Kup", "Sifra_art", "Cena", "Popust", "KatCena")
        Assert.Empty(Poraki)
        ' From sugar on: the seeded 58 against the catalogue's 60 (other tests add other articles).
        Assert.Equal("000001 001002 58 2 60", Redovi(0))
        ' The client typed in txtKom must reach the procedure as @Sifra_Kup.
        Assert.Contains("EXEC sp_PreglCenovnik @KojCenovnik=NULL, @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaCenovniciPoKomintenti()
        ' Client from and client to are both 000001, so only that client's rows come back.
        ' Assert.Contains is used because the list may hold more articles than 001002.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenPoKomint)(SqlStandIn.Meni("a-spec_cenpokomint"), {"txtKom", "txtKomDo"}, {"000001", "000001"}, "Sifra_Kup", "ImeKup", "Sifra_art", "Cena")
        Assert.Empty(Poraki)
        Assert.Contains("000001 Kupuvac 001002 58", Redovi)
        ' The from/to pair typed in txtKom and txtKomDo reaches the procedure as @Sifra_Kup_Od and
        ' @Sifra_Kup_Do.
        Assert.Contains("EXEC sp_PreglKupPoCenovnik @KojCenovnik=NULL, @Sifra_Kup_Od='000001', @Sifra_Kup_Do='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub LimitiPoDiviziiSeZacuvuvaatAkoNeJaNadminuvaatLimitotNaKomintentot()
        ' Poraka collects message texts apart from Poraki, because here one refusal is expected
        ' and counted.
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        ' The program's own messages (MsgOpst) are read as they come up, the screen is run inside.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                ' MeniAkt opens the menu entry a-komlimitdiv and returns its form, which is used
                ' as m for the rest of the run.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-komlimitdiv", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra_Kup", "000071")
                ' Before any change, client 000071 has one division row: 71 at 6000.
                Pred = Redovi(m, "lstStavki", "div", "iznos")
                ' 6000 + 5000 is more than the client's limit of 10000: the program says so and saves nothing.
                VnesiRed(m, "lstStavki", 2, {"div", "iznos"}, {"txtSifra_Div", "txtIznos"}, {"72", "5000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Row 2 still holds division 72 after the refusal, so only the amount is retyped.
                ' 6000 + 4000 = 10000 is not more than the limit of 10000, and this save goes
                ' through.
                VnesiRed(m, "lstStavki", 2, {"iznos"}, {"txtIznos"}, {"4000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Typing the client again reloads both divisions from the database, now with their
                ' names in ImeDiv.
                Vnesi(m, "txtSifra_Kup", "000071")
                Posle = Redovi(m, "lstStavki", "div", "ImeDiv", "iznos")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"71|6000"}, Pred.Select(Function(r) r.Replace(".0000", "")).ToArray())
        ' Exactly one message is expected, the refusal of 6000 + 5000 = 11000; the second confirm
        ' raises none.
        Assert.Single(Poraka)
        Assert.StartsWith("Zbirlimiti 10000", Poraka(0))
        Assert.Equal({"71|Prodazba Sever|6000", "72|Prodazba Jug|4000"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        ' The log is split into lines and the matches are counted. A single save line for division
        ' 72 shows that the refused first confirm reached no save procedure.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKomlimitDiv @Sifra_Kup='000071', @Sifra_Div=72")))
        ' The accepted change is also archived with the amount 4000 and Kod 'I'.
        Assert.Contains("EXEC sp_ZacuvajKomLimitDivArh @Sifra_Kup='000071', @Sifra_Div=72, @Iznos=4000, @Kod='I'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaLimitiPoDivizii()
        ' Client 000071 and division 71 narrow the review to a row that holds the client's overall
        ' Limit_Dolzi of 10000 beside the division's 6000.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglKomLimitDiv)(SqlStandIn.Meni("a-preglkomlimitdiv"), {"txtSifra_Kup", "txtDivizija"}, {"000071", "71"}, "Sifra_Kup", "Limit_Dolzi", "ImeDiv", "Iznos")
        Assert.Empty(Poraki)
        Assert.Equal("000071 10000 Prodazba Sever 6000", Redovi(0))
        Assert.Contains("EXEC sp_ListKomLimitDiv @Sifra_kup='000071', @Sifra_Div=71", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaPromeniNaLimitite()
        ' Only the client is typed, so every archived change of its limits may come back. Only
        ' Redovi(0) is checked, because the limit test may archive a further row.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglKomLimitDivArh)(SqlStandIn.Meni("a-preglkomlimitdivarh"), {"txtSifra_Kup"}, {"000071"}, "Sifra_Kup", "Sifra_Div", "Iznos", "Kod")
        Assert.Empty(Poraki)
        Assert.Equal("000071 71 6000 V", Redovi(0))
        Assert.Contains("EXEC sp_ListKomLimitDivArh @Sifra_kup='000071'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromenaNaMagCeniGiPresmetuvaIzlezniteStavkiOdPriemite()
        ' Object, because ExecuteScalar returns the raw column value; it is converted only in the
        ' assert.
        Dim Poraka As String = "", MagCena As Object = Nothing
        Sql.VoEkran(Of WTrgP.ObrSmeniMagCena)(Poraki, SqlStandIn.Meni("a-prommagcena"),
            Sub(e)
                Vnesi(e, "txtSifOE", "1")
                ' Both pickers are set the way VnesiDatum does it: focus, value, then move on so
                ' their validation runs. Both ends are 2026-12-01, a single day.
                For Each Pole As String In {"txtDatOd", "txtDatDo"}
                    Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(e, Pole), DateTimePicker)
                    k.Focus()
                    k.Value = New Date(2026, 12, 1)
                    e.SelectNextControl(k, True, True, True, True)
                Next
                Vnesi(e, "txtArtOd", "001001")
                Vnesi(e, "txtArtDo", "001001")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                ' TekstPoraki holds the processing's own output text, which is checked afterwards
                ' for the word Greska.
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' The flour invoice of 12-01 as the stock reports read it.
                Using k As New System.Data.SqlClient.SqlCommand("SELECT MagCena FROM Stavr WHERE Sifra_Dok = 'FAK' AND Broj_Dok = 17", CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), System.Data.SqlClient.SqlConnection))
                    ' The query runs on the connection held in a static field named cn, read by
                    ' reflection with GetValue(Nothing), so it reads the database the processing
                    ' just wrote to.
                    MagCena = k.ExecuteScalar()
                End Using
            End Sub)
        Assert.Empty(Poraki)
        Assert.DoesNotContain("Greska", Poraka)
        ' The receipts of 100 at 38.5 and 50 at 39 before it.
        Assert.Equal(38.6667D, Math.Round(Convert.ToDecimal(MagCena), 4))
        ' Worked value: (100 × 38.5 + 50 × 39) / 150 = (3850 + 1950) / 150 = 38.6666…, which
        ' rounds to 38.6667. The call itself carries NULL document type and number, since the run
        ' was by unit, date and article range; the date is matched only up to its day.
        Assert.Contains("EXEC sp_SmeniMagCena @Sifra_OE='1', @Sifra_Dok=NULL, @Broj_Dok=NULL, @Datum_Dok='2026-12-01", Sql.Log())
    End Sub

    <Fact>
    Public Sub DogovorenCenovnikSeZacuvuvaIPovtornoOtvora()
        Dim Zaglavie As String = "", Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCenovnikDog)(Poraki, SqlStandIn.Meni("a-vnes_cenpokomint_dog"),
            Sub(m)
                ' Contract number first, then client; the same pair in the same order reopens the
                ' contract further down.
                Vnesi(m, "txtDogBr", "D-26/1")
                Vnesi(m, "txtKom", "000001")
                ' Row 1, because a new contract's grid starts empty: article 002001 at 72 for a
                ' quantity of 500.
                VnesiRed(m, "lstStavki", 1, {"art", "cena", "kolic"}, {"txtArt", "txtCena", "txtKolic"}, {"002001", "72", "500"})
                Vnesi(m, "txtTip_Cenovnik", "I")
                Vnesi(m, "txtRok_Dosp", "30")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtDogBr", "D-26/1")
                Vnesi(m, "txtKom", "000001")
                ' The header fields are read after reopening, so 'I|30' shows that the type and
                ' payment term were stored, not just left on screen.
                Zaglavie = SqlStandIn.Kontrola(m, "txtTip_Cenovnik").Text & "|" & SqlStandIn.Kontrola(m, "txtRok_Dosp").Text
                Posle = Redovi(m, "lstStavki", "art", "imeart", "cena", "kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("I|30", Zaglavie)
        Assert.Equal({"002001|Sok portokal 1l|72|500"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        ' @TipKup='ALL' and @Rbr=0 come from the screen, since the test typed neither of them.
        Assert.Contains("EXEC SP_ZacuvajCenDogSta @Sifra_Kup='000001', @TipKup='ALL', @DogBr='D-26/1', @Rbr=0, @Sifra_art='002001', @Cena=72", Sql.Log())
    End Sub

    ''' <summary>The contract price lists' reviews with "all dates" ticked: client, contract and the review's columns.</summary>
    Private Function PregledDogovor(ByVal Kod As String, ParamArray Koloni As String()) As String()
        ' Opening is a custom action here because chSite has to be ticked on the opened form
        ' before Pregled types client and contract. The contract asked for is always the seeded
        ' D-26/0.
        Return Pregled(Of WTrgP.PodgCenDog)(Sub()
                                                 Dim p As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                 CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                                             End Sub, {"txtKom", "txtDogBr"}, {"000001", "D-26/0"}, Koloni)
    End Function

    <Fact>
    Public Sub SpecifikacijaNaDogovoreniCenovnici()
        Dim Redovi As String() = PregledDogovor("a-spec_cenpokomint_dog", "DogBr", "Sifra_Kup", "Rok_Dosp", "BrArtikli")
        Assert.Empty(Poraki)
        ' BrArtikli 1: the seeded contract D-26/0 has a single article.
        Assert.Equal({"D-26/0 000001 30 1"}, Redovi)
        ' Besides client and contract, the call carries @Aktiven='D' and NULL types, since nothing
        ' else was chosen on the screen.
        Assert.Contains("EXEC sp_SpecCenDog @Sifra_Kup='000001', @TipKup=NULL, @TipCenovnik=NULL, @Aktiven='D', @DogBr='D-26/0'", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalizaNaDogovoreniCenovniciSoRealizacija()
        ' Nothing went out to the buyer under the contract yet: realised 0.
        Dim Redovi As String() = PregledDogovor("a-preg_cenpokomint_dog", "DogBr", "Sifra_Art", "Cena", "Kolic_Dog", "Realizirano")
        Assert.Empty(Poraki)
        ' One row is expected: contract price 73 for a contracted quantity of 1000.
        Assert.Equal({"D-26/0 002001 73 1000 0"}, Redovi)
        ' Only the client part of the call is matched.
        Assert.Contains("EXEC sp_SpecCenDogSta @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdaznoMestoSeZacuvuvaSoSopstvenSerijskiBroj()
        Dim Vrednosti As String = "", Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-prodmest", "", "", "", Nothing, Nothing)
                ' A new point of sale, 100002, gets its description, litres and serial number
                ' typed in turn.
                Vnesi(m, "txtSifra", "100002")
                Vnesi(m, "txtOpis", "Frizider 200 l")
                Vnesi(m, "txtLitri", "200")
                ' The seeded refrigerator 100001 already has this serial number: refused with the program's message.
                Vnesi(m, "txtBrMotor", "M-1001")
                ' The first confirm carries the duplicate serial, is refused, and its message
                ' lands in Poraka.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Only the serial changes; the other fields keep their values, and the second
                ' confirm saves.
                Vnesi(m, "txtBrMotor", "M-1002")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Typing the code again reloads the record, so Vrednosti reflects what was stored.
                Vnesi(m, "txtSifra", "100002")
                Vrednosti = String.Join("|", {"txtOpis", "txtLitri", "txtBrMotor"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                ' The reopened record counts as touched, so closing would ask whether to drop the changes.
                m.Dispose()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Single(Poraka)
        ' The refusal message ends with the code of the point of sale that already holds the
        ' serial, 100001.
        Assert.EndsWith(" 100001", Poraka(0))
        Assert.Equal("Frizider 200 l|200|M-1002", Vrednosti)
        ' There is one save call for 100002 across both confirms, so the refused confirm reached
        ' no save.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajProdMest @Sifra_Mest='100002'")))
    End Sub

    <Fact>
    Public Sub ZadolzuvanjeNaProdaznoMestoGoPostavuvaKajKomintentot()
        Dim Poraka As New List(Of String), Kupuvac As String = ""
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-vnes_prodmest", "", "", "", Nothing, Nothing)
                ' The document number is left empty. The log then shows the save returning number
                ' 2 through an OUTPUT parameter, document 1 being the seeded one.
                Vnesi(m, "txtBrojDok", "")
                Vnesi(m, "txtVlIzlPros", "I")
                Vnesi(m, "txtSifra_Mest", "100003")
                Vnesi(m, "txtSifra_Kup", "000001")
                ' Placing it with a client needs the representative: the program says so and saves nothing.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' With representative 71 added, the second confirm saves.
                Vnesi(m, "txtSifra_Pat", "71")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' The point of sale as the program reads it now.
                Dim Mesto As New WTrgP.BazaProdMest()
                Dim Gr As WTrgP.Greski
                If Mesto.Podigni("100003", WTrgP.PodigniOpcii.Postoecki, Gr) Then Kupuvac = Mesto.Sifra_Kup
                ' The screen starts the next document at once; closing it would ask whether to drop it.
                m.Dispose()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"Vnesete patnik"}, Poraka)
        ' Trimmed before comparing, so padding on the stored code does not matter; the placement
        ' must have moved 100003 to client 000001.
        Assert.Equal("000001", Kupuvac.Trim())
        ' A single save line for 100003 shows that the first, refused confirm wrote nothing.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajStaProdMest @Broj_Dok=2 OUTPUT, @Sifra_Mest='100003'")))
    End Sub

    <Fact>
    Public Sub PregledNaProdazniMestaKajKomintentot()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPregProdMest)(SqlStandIn.Meni("a-preg_prodmest"), {"txtKom"}, {"000001"}, "Sifra_Mest", "Sifra_Kup", "Litri", "BrMotor")
        Assert.Empty(Poraki)
        ' The seeded refrigerator; the placement test of this class may add 100003.
        Assert.Equal("100001 000001 300 M-1001", Redovi(0))
        ' Only the client is typed, so the call carries @Sifra_Mest=NULL.
        Assert.Contains("EXEC sp_PregledProdMest @Sifra_Mest=NULL, @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaProdaznoMesto()
        ' chSite is ticked on the opened form before the point of sale 100001 is typed, as in
        ' PregledDogovor.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPregProdMest)(Sub()
                                                                      Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-kart_prodmest", "", "", "", Nothing, Nothing)
                                                                      CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                                                                  End Sub, {"txtSifMest"}, {"100001"}, "Sifra_Mest", "Broj_Dok", "VlIzlPros", "Sifra_Kup", "ImePat")
        Assert.Empty(Poraki)
        ' Only the first row is checked: document 1 with client 000001 and the representative's
        ' name in ImePat. Later placements can add rows.
        Assert.Equal("100001 1 I 000001 Patnik Sever", Redovi(0))
        Assert.Contains("EXEC sp_AnalProdMest @Sifra_Mest=100001", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromenaNaFiksnaCenaJaMenuvaCenataNaArtiklot()
        Dim Poraka As String = "", Cena As Decimal
        Sql.VoEkran(Of WTrgP.ObrPromFixCArt)(Poraki, SqlStandIn.Meni("a-promfixcart"),
            Sub(e)
                Vnesi(e, "txtSifArt", "001001")
                ' Flour's first price, 55 in the catalogue.
                Vnesi(e, "txtCena1", "57")
                ' cmdObrabotka runs the change, and TekstPoraki is read right after it for an
                ' error word.
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' The article is reloaded through BazaArtikl, so the check is on the stored
                ' Dogcena, not on the screen.
                Dim Art As New WTrgP.BazaArtikl()
                Dim Gr As WTrgP.Greski
                If Art.Podigni("001001", WTrgP.PodigniOpcii.Postoecki, Gr) Then Cena = Art.Dogcena
            End Sub)
        Assert.Empty(Poraki)
        Assert.DoesNotContain("Greska", Poraka)
        Assert.Equal(57D, Cena)
        ' The call is matched in two pieces around @Datum_VaziOd, whose value depends on the run
        ' date.
        Assert.Contains("EXEC sp_PromRazlFixArt @Sifra_art='001001', @Datum_VaziOd=", Sql.Log())
        ' The second piece carries the old 55 in four decimals, the new 57 as typed, price 1 and
        ' @SmeniTekCena='D'.
        Assert.Contains("@StaraCena=55.0000, @NovaCena=57, @KojaCena='1', @SmeniTekCena='D'", Sql.Log())
    End Sub

    <Fact>
    Public Sub RabatiNaPodgrupaPoTipKupuvacSeZacuvuvaat()
        Dim Posle As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-cenpodgr", "", "", "", Nothing, Nothing)
                ' Subgroup 000001: wholesale (71) has 3 % stored, retail (72) none yet.
                Vnesi(m, "txtKluc", "000001")
                ' Per the expected rows, row 2 is type 72; only its discount is typed.
                VnesiRed(m, "lstStavki", 2, {"uces"}, {"txtUces"}, {"7"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtKluc", "000001")
                Posle = Redovi(m, "lstStavki", "sifra", "uces")
                ' The reopened grid counts as touched, so closing would ask whether to drop the changes.
                m.Dispose()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        ' No message is expected, because the discount of 7 is accepted.
        Assert.Empty(Poraka)
        ' Rows of code 94… are seed/99i-bazaak2.sql's, 834 seed/99zz-param17.sql's.
        Assert.Equal({"71|3", "72|7"}, Posle.Where(Function(r) Not r.StartsWith("94") AndAlso Not r.StartsWith("834|")).Select(Function(r) r.Replace(".0000", "")).ToArray())
        ' Before comparing, rows whose code starts with 94 or is 834 are filtered out, and
        ' '71|3.0000' becomes '71|3'. The save sends @Cena=0 with the discount, since no price was
        ' typed for the row.
        Assert.Contains("EXEC sp_ZacuvajCenPoPodgr @Sifra_podelba='000001', @TipKup='72', @Cena=0, @Uces=7", Sql.Log())
    End Sub

    <Fact>
    Public Sub PecatenjeNaDogovorenCenovnik()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenDog)(SqlStandIn.Meni("a-pec_cenpokomint_dog"), {"txtKom", "txtDogBr"}, {"000001", "D-26/0"}, "DogBr", "Sifra_Art", "Cena", "Kolic_Dog")
        Assert.Empty(Poraki)
        ' One row is expected: contract D-26/0 with article 002001 at 73 for 1000.
        Assert.Equal({"D-26/0 002001 73 1000"}, Redovi)
        ' The printout's call carries the client and contract, with @TipKup=NULL.
        Assert.Contains("EXEC sp_PecSpecCenDog @Sifra_Kup='000001', @TipKup=NULL, @DogBr='D-26/0'", Sql.Log())
    End Sub

    <Fact>
    Public Sub OdobrenieSePecatiOdZacuvaniotFinansiskiDokument()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String), PoTip10 As String() = Nothing
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-odob_zadol", "", "", "", Nothing, Nothing)
                ' An invoice (type 10) is a stock document: the program refuses to print it as a note.
                Vnesi(p, "txtOrgEd", "1") : Vnesi(p, "txtSifraDok", "10") : Vnesi(p, "txtBrDok", "1")
                ' The line above holds three statements separated by colons: unit 1, document type
                ' 10, number 1. This show attempt is refused.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Messages gathered so far belong to the type-10 attempt. They are kept in
                ' PoTip10, and Poraka is cleared so the 801 attempt is judged alone.
                PoTip10 = Poraka.ToArray() : Poraka.Clear()
                ' The stored financial invoice 1/801/1 to client 000001: 1180 with 180 VAT.
                Vnesi(p, "txtSifraDok", "801")
                ' Only the type changed, to 801; unit and number stay 1 from before.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Last, not Single: this takes the last report window in OpenForms, whatever else
                ' is still open.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                ' The note is read from the DataGridView inside the report viewer.
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' No decimals are stripped on this path, so Danok keeps its '180.00' in the
                ' expected row.
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", {"Sifra_Kup", "ImeKup", "Iznos", "Danok"}.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
                Izv.Close()
                ' Both the report and the screen are closed inside the run.
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"Ne moze zadol"}, PoTip10)
        Assert.Empty(Poraka)
        Assert.Equal({"000001 Kupuvac 1180 180.00"}, Redovi)
        Assert.Contains("EXEC sp_Odobrenie @Sifra_OE=1, @Sifra_Dok=801, @Broj_Dok=1", Sql.Log())
        ' The trailing comma after 10 keeps the check from matching a call for a longer code such
        ' as 101.
        Assert.DoesNotContain("EXEC sp_Odobrenie @Sifra_OE=1, @Sifra_Dok=10,", Sql.Log())
    End Sub

    <Fact>
    Public Sub FinansiskaRazlikaSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskFinRazl)(Poraki, SqlStandIn.Meni("a-vnes_finrazl"),
            Sub(m)
                Vnesi(m, "txtSifOE", "1")
                ' After the unit is typed, the screen proposes a document number. It is kept in
                ' Broj, typed back to accept it, and reused both to reopen and to match the log.
                Broj = SqlStandIn.Kontrola(m, "txtBrDok").Text
                Vnesi(m, "txtBrDok", Broj)
                ' The item typed as a user does: each field focused, typed and left.
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                ' Each entry is a triple: grid column, its editing field, value. The loop moves to
                ' that cell on row 1, then Vnesi types and leaves the field.
                For Each kp In {({"sifart", "txtSifArt", "002001"}), ({"vlez", "txtVlez", "25"})}
                    Lista.OdiNaRedicaKolona(1, kp(0))
                    Vnesi(m, kp(1), kp(2))
                Next
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", Broj)
                ' Reopened by the unit and the same number, so Posle is what was stored.
                Posle = Redovi(m, "lstStavki", "sifart", "vlez", "izlez")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ZacuvajRazlFin @Sifra_oe=1, @Broj_RazlFin=" & Broj, Sql.Log())
        ' Here values carry two decimals, so '.00' and ',00' are stripped: '002001|25.00|0.00'
        ' becomes '002001|25|0'.
        Assert.Equal({"002001|25|0"}, Posle.Select(Function(r) r.Replace(".00", "").Replace(",00", "")).ToArray())
    End Sub

    <Fact>
    Public Sub RazlikaVoProdazbaSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Posle As String() = Nothing
        ' Unit 94's retail price of 002001 goes from 50 to 55 for 10 l: the difference is the
        ' quantity times the price change.
        Sql.VoEkran(Of WTrgP.MaskRazlProd)(Poraki, SqlStandIn.Meni("a-vnes_razlprod"),
            Sub(m)
                Vnesi(m, "txtSifOE", "94")
                ' Broj is the number the screen proposes for unit 94.
                Broj = SqlStandIn.Kontrola(m, "txtBrDok").Text
                Vnesi(m, "txtBrDok", Broj)
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                For Each kp In {({"sifart", "txtSifArt", "002001"}), ({"kolic", "txtKolic", "10"}), ({"staracena", "txtStaraCena", "50"}), ({"novacena", "txtNovaCena", "55"})}
                    Lista.OdiNaRedicaKolona(1, kp(0))
                    Vnesi(m, kp(1), kp(2))
                Next
                ' Confirm saves. The assert on the call then expects 10 × (55 − 50) = 50 as
                ' @Iznos_Razl, with @VlIzl='V'.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifOE", "94")
                Vnesi(m, "txtBrDok", Broj)
                ' Cisto strips four-decimal and then two-decimal zeros. The vlez column carries
                ' the computed 50.
                Posle = Redovi(m, "lstStavki", "sifart", "kolic", "staracena", "novacena", "vlez").Select(Function(r) Cisto(r)).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ZacuvajRazlProd @Sifra_oe=94, @Broj_RazlProd=" & Broj & ", @VlIzl='V', @Iznos_Razl=50", Sql.Log())
        ' Reopened, the row shows quantity 10, old 50, new 55 and the difference 50 in vlez.
        Assert.Equal({"002001|10|50|55|50"}, Posle)
        ' The same item in the financial-only screen with both an increase and a decrease is
        ' refused with the program's message, and nothing is written.
        Sql.VoEkran(Of WTrgP.MaskRazlProd)(Poraki, SqlStandIn.Meni("a-vnes_razlprod_fin"),
            Sub(m)
                Vnesi(m, "txtSifOE", "94")
                ' The proposed number is typed back unchanged.
                Vnesi(m, "txtBrDok", SqlStandIn.Kontrola(m, "txtBrDok").Text)
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                ' vlez 5 and izlez 3 go into the same row.
                For Each kp In {({"sifart", "txtSifArt", "002001"}), ({"vlez", "txtVlez", "5"}), ({"izlez", "txtIzlez", "3"})}
                    Lista.OdiNaRedicaKolona(1, kp(0))
                    Vnesi(m, kp(1), kp(2))
                Next
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
            End Sub)
        ' The earlier assert covered the first run; here a message is expected in Poraki rather
        ' than none.
        Assert.Contains(Poraki, Function(p) p.StartsWith("Ne moze istovremeno da se knizi na VLEZ i IZLEZ"))
        ' A save of the exit would log @VlIzl='I' with 3; its absence shows nothing was written.
        Assert.DoesNotContain("@VlIzl='I', @Iznos_Razl=3", Sql.Log())
    End Sub

    ' The analytics of the stored differences of unit 1, one document by its number: the retail
    ' price difference 1 (seed/40-analizi.sql) and the financial difference 3 (seed/92-uslovi.sql).
    <Theory>
    <InlineData("a-anal_razlprod", "1", "Broj_RazlProd Sifra_Art Kolic StaraCena NovaCena Vlez Izlez", "1 002001 48 90 95 240 0")>
    <InlineData("a-anal_finrazl", "3", "Broj_RazlFin Sifra_Art Vlez Izlez", "3 002001 0 40")>
    Public Sub AnalitikaNaRazliki(ByVal Kod As String, ByVal Broj As String, ByVal Koloni As String, ByVal Red As String)
        ' Koloni arrives as one space-separated string of column names and is split when the rows
        ' are read.
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgFinRazl)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                Vnesi(p, "txtBrOd", Broj)
                Vnesi(p, "txtBrDo", Broj)
                ' btnPreview sends the report to the viewer, whose inner DataGridView is read
                ' instead of a DataGrid.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().Single()
                ' Decimal cells are formatted with '0.##', so 240.0000 becomes 240; other cells
                ' use their plain text. For the retail row, 48 × (95 − 90) = 240 is the expected
                ' Vlez.
                Rezultat = Mreza.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", Koloni.Split(" "c).Select(Function(k) If(TypeOf r.Cells(k).Value Is Decimal, CDec(r.Cells(k).Value).ToString("0.##"), Convert.ToString(r.Cells(k).Value))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Exactly one row is expected, since both ends of the number range are the same document.
        Assert.Equal({Red}, Rezultat)
    End Sub

    <Fact>
    Public Sub PocetnaNabavnaCenaSeZacuvuvaIOtvora()
        Dim Otvorena As String = ""
        ' Unit 94's opening purchase price of 002001: 48, saved and found again on reopening.
        Sql.VoEkran(Of WTrgP.MaskPocNabCeni)(Poraki, SqlStandIn.Meni("a-pocnabceni"),
            Sub(m)
                ' Unit 94 and article 002001 form the key that is typed again to reopen.
                Vnesi(m, "txtSifra_Oe", "94")
                Vnesi(m, "txtSifra_Art", "002001")
                Vnesi(m, "txtNabCena", "48")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Oe", "94")
                Vnesi(m, "txtSifra_Art", "002001")
                ' Typing unit and article again reloads the stored price into txtNabCena.
                Otvorena = SqlStandIn.Kontrola(m, "txtNabCena").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ZacuvajPocNabCeni @Sifra_Oe='94', @Sifra_Art='002001', @NabCena=48", Sql.Log())
        ' Cisto makes '48.0000' or '48.00' read '48'.
        Assert.Equal("48", Cisto(Otvorena))
    End Sub

    <Fact>
    Public Sub ProsecnaCenaDavaFinansiskaRazlika()
        Dim Stavki As String() = Nothing
        ' Unit 92's November 2024 (seed/92-uslovi.sql): 001002 came in at 40 and 50 and went out at
        ' 40; at the average of 45 the goods sent out cost 50 more, which the program hands to a new
        ' financial difference (a-vnes_finrazl) as an exit.
        Sql.VoEkran(Of WTrgP.ObrFinRazl)(Poraki, SqlStandIn.Meni("a-upr_kart"),
            Sub(o)
                ' Unit 92, then the first and last day of November 2024, typed through VnesiDatum
                ' so their validation runs.
                Vnesi(o, "txtOrgEd", "92")
                VnesiDatum(o, "txtPocDat", New Date(2024, 11, 1))
                VnesiDatum(o, "txtKrDat", New Date(2024, 11, 30))
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                ' The processing opens MaskFinRazl as another MDI child of the same parent; Single
                ' expects exactly one such child.
                Dim m As WTrgP.MaskFinRazl = o.MdiParent.MdiChildren.OfType(Of WTrgP.MaskFinRazl)().Single()
                Vnesi(m, "txtSifOE", "92")
                ' The number already in txtBrDok is typed back so that the document it names is
                ' loaded.
                Vnesi(m, "txtBrDok", SqlStandIn.Kontrola(m, "txtBrDok").Text)
                Stavki = Redovi(m, "lstStavki", "sifart", "vlez", "izlez").Select(Function(r) Cisto(r)).ToArray()
                m.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The article range and @Datum_Poc are NULL; only the unit and the month were given.
        Assert.Contains("EXEC SP_NajdiFinRazl @Sifra_Oe='92', @Sifra_Art_Od=NULL, @Sifra_Art_Do=NULL, @Datum_Poc=NULL, @Datum_Od='2024-11-01", Sql.Log())
        ' After Cisto the loaded document holds one row: 001002 with vlez 0 and izlez 50.
        Assert.Equal({"001002|0|50"}, Stavki)
    End Sub

    ''' <summary>Types a date into a date field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Pole As String, ByVal Datum As Date)
        Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        ' The same focus, set and move order as Vnesi, but on a DateTimePicker whose Value is set
        ' instead of Text.
        k.Focus()
        k.Value = Datum
        Ekran.SelectNextControl(k, True, True, True, True)
    End Sub

    ''' <summary>A grid value without the trailing zeros of its decimals.</summary>
    Private Shared Function Cisto(ByVal Red As String) As String
        ' '.0000' must go before '.00', because the other order turns '58.0000' into '5800'
        ' instead of '58'. Both separators are covered, since the culture decides between '.' and
        ' ','.
        Return Red.Replace(".0000", "").Replace(",0000", "").Replace(".00", "").Replace(",00", "")
    End Function

    <Fact>
    Public Sub OpstiUsloviPoArtiklOdDatumSeZacuvuvaatIVazatOdTojDatum()
        Dim Posle As String() = Nothing, Pred15 As String() = Nothing, Na10 As String() = Nothing
        ' The three articles of 10-osnovni.sql (other seeds add more).
        Dim Nasi = Function(r As String()) r.Where(Function(x) x.StartsWith("001001|") OrElse x.StartsWith("001002|") OrElse x.StartsWith("002001|")).Select(Function(x) Cisto(x)).ToArray()
        Sql.VoEkran(Of WTrgP.MaskUslKomercPer)(Poraki, SqlStandIn.Meni("a-uslkomper2cart"),
            Sub(m)
                ' Flour has 54 / 64 from 12-01: the 15th shows it, the others have none yet.
                VnesiDatum(m, "txtDatOd", New Date(2026, 12, 15))
                ' The list as it stands on 12-15, read before any change.
                Pred15 = Redovi(m, "lstStavki", "sifra", "cena", "malcena")
                ' The juice's row (other seeds' articles may come before it).
                VnesiRed(m, "lstStavki", Array.FindIndex(Pred15, Function(x) x.StartsWith("002001|")) + 1, {"cena", "malcena"}, {"txtCena", "txtMalCena"}, {"74", "88"})
                ' The juice's grid row was found as FindIndex plus 1, which turns the 0-based
                ' array position into the grid's 1-based row. Confirm saves 74 and 88 from the
                ' 15th.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Typing the same date again reloads the list from the database.
                VnesiDatum(m, "txtDatOd", New Date(2026, 12, 15))
                Posle = Redovi(m, "lstStavki", "sifra", "ime", "cena", "malcena")
                ' A date before the 15th reloads the list as it stands on 12-10.
                VnesiDatum(m, "txtDatOd", New Date(2026, 12, 10))
                Na10 = Redovi(m, "lstStavki", "sifra", "cena", "malcena")
                ' Disposed rather than closed, so no question about unsaved changes can stop the
                ' run.
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001|54|64", "001002|0|0", "002001|0|0"}, Nasi(Pred15))
        Assert.Equal({"001001|Brasno T-400 1kg|54|64", "001002|Secer kristal 1kg|0|0", "002001|Sok portokal 1l|74|88"}, Nasi(Posle))
        ' The juice's new price holds from the 15th only.
        Assert.Equal({"001001|54|64", "001002|0|0", "002001|0|0"}, Nasi(Na10))
        ' The trailing space after the procedure name keeps longer procedure names out of the
        ' count; one such call is expected in the whole log.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_ZacuvajUsl_Komerc_Per ")))
        ' The juice's saved row: article type 'A', code 002001, price 74 and retail price 88, with
        ' no end date.
        Assert.Contains("@Tip_Sif_Art='A', @Sif_Art_Gen='002001', @Rok_Dosp=0, @Datum_Do=NULL, @Uces=0, @Dod_Uces=0, @Cena=74, @MalCena=88", Sql.Log())
    End Sub

    <Fact>
    Public Sub UsloviNaKomintentPoPodgrupaIPoDobavuvac()
        Dim Podgr As String() = Nothing, Dob As String() = Nothing, Poraka As New List(Of String)
        ' Both screens take the same steps: client, date, grid edits, confirm, reopen. The If
        ' branches differ only in the cells edited and the result kept.
        For Each Kod As String In {"a-uslkomperkupkomb", "a-uslkomperkupdob"}
            ' MsgKopce forms are watched here, and each one's two texts are joined with '|'.
            Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtKup", "000001")
                    VnesiDatum(m, "txtDatOd", New Date(2026, 12, 15))
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    If Kod = "a-uslkomperkupkomb" Then
                        ' A discount over 100 %: the program says so and keeps the cell.
                        Lista.OdiNaRedicaKolona(2, "uces")
                        ' 150 is typed into row 2's discount cell, after the move to that cell on
                        ' the line above.
                        SqlStandIn.Kontrola(m, "txtUces").Text = "150"
                        ' Leaving the cell raises the refusal, and the cell stays current. The
                        ' next '5' therefore lands in row 2, not row 1, which is why 000002 ends
                        ' with a discount of 5.
                        Lista.OdiNaRedicaKolona(1, "uces")
                        ' Juices (subgroup 000002) at 80, 5 % off for the buyer.
                        SqlStandIn.Kontrola(m, "txtUces").Text = "5"
                        ' VnesiRed then types 80 as row 2's price and moves back to row 1.
                        VnesiRed(m, "lstStavki", 2, {"cena"}, {"txtCena"}, {"80"})
                    Else
                        ' The supplier's goods: 4 % from 12-01, now 6 %.
                        VnesiRed(m, "lstStavki", 1, {"uces"}, {"txtUces"}, {"6"})
                        ' After VnesiRed's own move back to row 1, moving to row 2 leaves the
                        ' edited row 1 before confirming.
                        Lista.OdiNaRedicaKolona(2, "uces")
                    End If
                    CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                    Vnesi(m, "txtKup", "000001")
                    VnesiDatum(m, "txtDatOd", New Date(2026, 12, 15))
                    ' Each screen is read with its own columns: subgroups have a price and a
                    ' discount, suppliers only a discount.
                    If Kod = "a-uslkomperkupkomb" Then Podgr = Redovi(m, "lstStavki", "sifra", "ime", "cena", "uces") Else Dob = Redovi(m, "lstStavki", "sifra", "ime", "uces")
                    m.Dispose()
                End Sub, Sub(p) Poraka.Add(p.Poraka & "|" & p.Poraka2))
        Next
        Assert.Empty(Poraki)
        ' One message across both runs, the refusal of 150, with an empty second text.
        Assert.Equal({"Nedozv rabat|"}, Poraka)
        ' Only the first seed's subgroups: the other units' seeds add subgroups of their own (94…, 99…).
        Assert.Equal({"000001|Brasno i secer|0|0", "000002|Sokovi|80|5"}, Podgr.Where(Function(r) r.StartsWith("0000")).Select(Function(r) Cisto(r)).ToArray())
        ' Only the first seed's suppliers: the other units' seeds add suppliers of their own (0089…, 0099…).
        Assert.Equal({"000002|Dobavuvac|6"}, Dob.Where(Function(r) r.StartsWith("0000")).Select(Function(r) Cisto(r)).ToArray())
        ' The conditions are loaded for client type 'K' with code 000001.
        Assert.Contains("EXEC sp_PodigniUsl_Komerc_Per @VlIzl='I', @Tip_Sif_Kup='K', @Sif_Kup_Gen='000001'", Sql.Log())
    End Sub

    ''' <summary>The review of prices by date (a-pregl_cenartper, or with history a-cenartper_ist) from Od to Do for the article typed.</summary>
    Private Function PregledCeni(ByVal Kod As String, ByVal Od As Date, ByVal DoDat As Date, ByVal Art As String) As String()
        ' The dates are typed on the opened form before Pregled types the article range; Od and
        ' DoDat are the two ends of the period.
        Return Pregled(Of WTrgP.PodgCenArtKomPer)(Sub()
                                                      Dim p As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                      VnesiDatum(p, "txtOd", Od)
                                                      VnesiDatum(p, "txtDo", DoDat)
                                                  End Sub, {"txtArtOd", "txtArtDo"}, {Art, Art}, "Sifra_Art", "Datum_Od", "Datum_Do", "Cena", "MalCena")
    End Function

    <Fact>
    Public Sub PregledNaCeniNaDatumIIstorijatNaCeni()
        ' Flour: 52 / 62 from 11-01, 54 / 64 from 12-01.
        Dim NaDatum As String() = PregledCeni("a-pregl_cenartper", New Date(2026, 11, 20), New Date(2026, 11, 20), "001001")
        ' A three-month range, from 10-01 to 12-31, so the history covers both the November and
        ' the December prices.
        Dim Istorija As String() = PregledCeni("a-cenartper_ist", New Date(2026, 10, 1), New Date(2026, 12, 31), "001001")
        Assert.Empty(Poraki)
        ' Datumi turns the report's 'MM/dd/yyyy 00:00:00' dates into yyyy-MM-dd, so '11/01/2026
        ' 00:00:00' reads '2026-11-01'.
        Assert.Equal({"001001 2026-11-01 2026-11-30 52 62"}, NaDatum.Select(Function(r) Datumi(r)).ToArray())
        ' The December row has no end date. Its empty Datum_Do leaves two spaces between
        ' 2026-12-01 and 54.
        Assert.Equal({"001001 2026-11-01 2026-11-30 52 62", "001001 2026-12-01  54 64"}, Istorija.Select(Function(r) Datumi(r)).ToArray())
        ' A blank client type and an empty client code are sent, so no client is chosen.
        Assert.Contains("EXEC sp_Cenovnik_NaDatum @Tip_Sif_Kup=' ', @Sif_Kup_Gen=''", Sql.Log())
        Assert.Contains("EXEC sp_Cenovnici_Istorija @Tip_Sif_Kup=' ', @Sif_Kup_Gen='', @Datum_Do='2026-12-31", Sql.Log())
    End Sub

    ''' <summary>A report row with its dates as yyyy-MM-dd and without the trailing zeros of its prices.</summary>
    Private Shared Function Datumi(ByVal Red As String) As String
        ' The month is the first group: $3-$1-$2 rebuilds '12/01/2026 00:00:00' as '2026-12-01'.
        Red = System.Text.RegularExpressions.Regex.Replace(Red, "(\d\d)/(\d\d)/(\d{4}) 00:00:00", "$3-$1-$2")
        ' Dates already in ISO form lose only their midnight time. The '.00' strip relies on
        ' Pregled having removed '.0000' first: applied alone to '52.0000' it would leave '5200'.
        Return System.Text.RegularExpressions.Regex.Replace(Red, "(\d{4}-\d\d-\d\d) 00:00:00", "$1").Replace(".00", "").Replace(",00", "")
    End Function

    <Fact>
    Public Sub NadomestokPoVidVozilaSeZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCenVidVoz)(Poraki, SqlStandIn.Meni("a-cen_vidvozila"),
            Sub(m)
                ' The lorry: 1500 up to 100 km, 4000 up to 300 km.
                Vnesi(m, "txtSifra_Vid_Voz", "KAM")
                ' Two tiers before the change: 100 km and 300 km, the second being row 2.
                Pred = Redovi(m, "lstStavki", "km", "cena")
                ' Only row 2's price changes, from 4000 to 4200.
                VnesiRed(m, "lstStavki", 2, {"cena"}, {"txtCena"}, {"4200"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Vid_Voz", "KAM")
                Posle = Redovi(m, "lstStavki", "km", "cena")
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"100|1500", "300|4000"}, Pred.Select(Function(r) Cisto(r)).ToArray())
        ' Saved over the stored rows, not added beside them.
        Assert.Equal({"100|1500", "300|4200"}, Posle.Select(Function(r) Cisto(r)).ToArray())
        ' The log must show the vehicle type's rows being loaded.
        Assert.Contains("EXEC sp_PodigniNisto", Sql.Log())
        ' The vehicle type's stored rows are removed with sp_BrisiCenVidVozila and the grid is
        ' written again, which is why the reopened list has two rows, not three.
        Assert.Contains("EXEC sp_BrisiCenVidVozila @Sifra_Vid_Voz='KAM'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NadomestokSoEdnaOtvorenaSkalaOstanuvaPoDveZacuvuvanja()
        ' The lorry's list cut to the one open tier (">", stored as 999999) at 5000, saved, reopened,
        ' saved unchanged and reopened again: the tier is still there; then its two tiers go back.
        Dim Posle1 As String() = Nothing, Posle2 As String() = Nothing
        ' The same vehicle type and screen as the test above, so both depend on its two seeded
        ' tiers.
        Sql.VoEkran(Of WTrgP.MaskCenVidVoz)(Poraki, SqlStandIn.Meni("a-cen_vidvozila"),
            Sub(m)
                ' A function, so the grid control is looked up again each time it is used.
                Dim Lista = Function() CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Vnesi(m, "txtSifra_Vid_Voz", "KAM")
                ' BrisiLista empties the grid, and DodajRedica appends one row of km and price.
                Lista().BrisiLista()
                Lista().DodajRedica({">", "5000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Vid_Voz", "KAM")
                Posle1 = Redovi(m, "lstStavki", "km", "cena")
                ' Saved again with nothing changed, so the single open tier has to survive a
                ' reload and a second save.
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Vid_Voz", "KAM")
                Posle2 = Redovi(m, "lstStavki", "km", "cena")
                ' The two tiers are put back and saved, because the database is shared and the
                ' other vehicle test expects 100/1500 and 300/4000 before its change.
                Lista().BrisiLista()
                Lista().DodajRedica({"100", "1500"})
                Lista().DodajRedica({"300", "4000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        ' Both readings must show just the open tier '>' at 5000.
        Assert.Equal({">|5000"}, Posle1.Select(Function(r) Cisto(r)).ToArray())
        Assert.Equal({">|5000"}, Posle2.Select(Function(r) Cisto(r)).ToArray())
    End Sub

    <Fact>
    Public Sub PecatenjeNaDokumentZaProdaznoMesto()
        ' Document 1 is typed in txtBrDok, and five columns, including the item's description, are
        ' read.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPregProdMest)(SqlStandIn.Meni("a-pecdok_prodmest"), {"txtBrDok"}, {"1"}, "Broj_Dok", "Sifra_Mest", "VlIzlPros", "Sifra_Kup", "OpisOdStaPrMest")
        Assert.Empty(Poraki)
        ' Document 1: the refrigerator 100001 placed with the buyer.
        Assert.Equal({"1 100001 I 000001 Postaven kaj kupuvacot"}, Redovi)
        ' The document is loaded by number for the printout.
        Assert.Contains("EXEC sp_PodigniStaProdMest @Broj_Dok=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub TipNaPeriodicenCenovnikSeZacuvuvaSoOrganizacioniteEdinici()
        Dim Zaglavie As String = "", Posle As String() = Nothing, Pred As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskTipPerCenovnik)(Poraki, SqlStandIn.Meni("a-tippercen"),
            Sub(m)
                ' The seeded retail type holds for Centrala; it is to hold for the import unit (2) too.
                Vnesi(m, "txtSifra", "1")
                ' Before the change, the type holds for unit 1 only.
                Pred = Redovi(m, "lstStavki", "orged", "imeorg")
                Vnesi(m, "txtIme", "Malo Centrala i Uvoz")
                ' Unit 2 goes into row 2, below the one seeded row; its name is expected back in
                ' imeorg after reopening.
                VnesiRed(m, "lstStavki", 2, {"orged"}, {"txtOrgEd"}, {"2"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra", "1")
                ' Header fields after the reload: the new name, with txtPrioritet, txtTipCen and
                ' txtDanCena unchanged as 1, 1 and D.
                Zaglavie = String.Join("|", {"txtIme", "txtPrioritet", "txtTipCen", "txtDanCena"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                Posle = Redovi(m, "lstStavki", "orged", "imeorg")
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|Centrala"}, Pred)
        Assert.Equal("Malo Centrala i Uvoz|1|1|D", Zaglavie)
        Assert.Equal({"1|Centrala", "2|Uvoz-izvoz"}, Posle)
        Assert.Contains("EXEC SP_IzmeniTipPerCenovnik @Sifra_TipC='1', @ImeTipC='Malo Centrala i Uvoz'", Sql.Log())
        ' The rename and the added unit go through separate procedures. The unit is added on its
        ' own, with @Sif_GrOrg=NULL.
        Assert.Contains("EXEC sp_ZacuvajTipPerCenVaziZa @Sifra_TipC='1', @Sif_GrOrg=NULL, @Sifra_OE='2'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KomercijalniUsloviNaKomintentSeZacuvuvaat()
        Dim Datum As Date, Posle As String = "", Uslovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrKomercUsl)(Poraki, SqlStandIn.Meni("a-komercuslkup"),
            Sub(e)
                ' The client's conditions by date start on 11-15 (3 % within 30 days).
                Vnesi(e, "txtSifraKup", "000071")
                ' Typing the client sets this picker, which the log ties to
                ' sp_DajMaxDatumUslKomerc; the assert expects 2026-11-15.
                Datum = CType(SqlStandIn.Kontrola(e, "txtDatumOpstiUslovi"), DateTimePicker).Value
                ' The conditions of that date, as the button opens them.
                CType(SqlStandIn.Kontrola(e, "cmdOpsti"), Button).PerformClick()
                ' cmdOpsti opens MaskUslKomercPer; Single expects exactly one of them open.
                Dim m As Form = Application.OpenForms.OfType(Of WTrgP.MaskUslKomercPer)().Single()
                Uslovi = Redovi(m, "lstStavki", "rok", "uces")
                ' Disposed so it does not stay open for the later Single lookups.
                m.Dispose()
                Vnesi(e, "txtDogovorBroj", "D-71")
                Vnesi(e, "txtUces_Kol", "2.5")
                ' cmdObrabotka saves the contract number and discount; typing the client again
                ' reloads them.
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Vnesi(e, "txtSifraKup", "000071")
                Posle = SqlStandIn.Kontrola(e, "txtDogovorBroj").Text & "|" & SqlStandIn.Kontrola(e, "txtUces_Kol").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(New Date(2026, 11, 15), Datum.Date)
        Assert.Equal({"30|3"}, Uslovi.Select(Function(r) Cisto(r)).ToArray())
        ' Normalised for culture and trailing zeros: 'D-71|2,5000' becomes 'D-71|2.5000' and then
        ' 'D-71|2.5'.
        Assert.Equal("D-71|2.5", Posle.Replace(",", ".").TrimEnd("0"c))
        Assert.Contains("EXEC sp_DajMaxDatumUslKomerc @Sifra_Kup='000071'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromotivnaAkcijaSeZacuvuvaIPovtornoOtvora()
        Dim Zaglavie As String = "", Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskAkciiPromo)(Poraki, SqlStandIn.Meni("a-vnes_akciipromo"),
            Sub(m)
                Vnesi(m, "txtSifra", "AK1")
                Vnesi(m, "txtAktivna", "D")
                VnesiDatum(m, "txtDatumPoc", New Date(2026, 12, 1))
                VnesiDatum(m, "txtDatumKraj", New Date(2026, 12, 31))
                Vnesi(m, "txtOpis", "Zimska akcija")
                ' Row 1: base article 001001, quantity 10, price 50, discount 5.
                VnesiRed(m, "lstStavki", 1, {"osn", "kol", "cena", "rab"}, {"txtSifArtOsn", "txtKolicina", "txtCena", "txtRabat"}, {"001001", "10", "50", "5"})
                ' VnesiRed ended on row 1, so moving to row 2 leaves the typed row before
                ' confirming.
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "osn")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra", "AK1")
                ' The end date is read below as yyyy-MM-dd, so the check does not depend on the
                ' culture.
                Zaglavie = String.Join("|", {"txtAktivna", "txtOpis"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text)) & "|" &
                    CType(SqlStandIn.Kontrola(m, "txtDatumKraj"), DateTimePicker).Value.ToString("yyyy-MM-dd")
                Posle = Redovi(m, "lstStavki", "osn", "imeosn", "kol", "cena", "rab")
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("D|Zimska akcija|2026-12-31", Zaglavie)
        Assert.Equal({"001001|Brasno T-400 1kg|10|50|5"}, Posle.Select(Function(r) Cisto(r)).ToArray())
        ' The header save carries the code, description and active flag as typed.
        Assert.Contains("EXEC SP_ZacuvajAkcijaPromo @Ozn_Akcija='AK1', @Opis_Akcija='Zimska akcija', @Aktivna='D'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaOpstiUsloviPoKomintenti()
        ' The whole of 2026 is the period, and client 000071 goes into txtSifKup.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenArtKomPer)(Sub()
                                                                       Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-opst_usl_kom", "", "", "", Nothing, Nothing)
                                                                       VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                                                                       VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                                                                   End Sub, {"txtSifKup"}, {"000071"}, "Sif_Kup_Gen", "ImeKup", "Datum_Od", "Rok_Dosp", "Uces")
        Assert.Empty(Poraki)
        ' The client's 3 % on all goods paid within 30 days, from 11-15.
        Assert.Equal({"000071 Kupuvac so limit 2026-11-15 30 3"}, Redovi.Select(Function(r) Datumi(r)).ToArray())
        Assert.Contains("EXEC sp_Cenovnici_Istorija @Datum_Do='2026-12-31", Sql.Log())
        ' The call carries client type 'K' with the client's code and an empty article type.
        Assert.Contains("@Tip_Sif_Art='', @Sif_Kup_Gen='000071', @Tip_Sif_Kup='K'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PeriodicenCenovnikSeZacuvuvaAkoArtiklotNeEVoDrugCenovnik()
        Dim Poraka As New List(Of String), Posle As String() = Nothing, Period As String = ""
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = Nothing
                ' Otvori assigns to the captured m, so after each call m is the newly opened form
                ' for type 1 from 2026-12-20.
                Dim Otvori = Sub()
                                 m = WTrgP.MeniAktSite.MeniAkt("a-percenceni", "", "", "", Nothing, Nothing)
                                 Vnesi(m, "txtTipPerCen", "1")
                                 VnesiDatum(m, "txtDatumOd", New Date(2026, 12, 20))
                             End Sub
                Otvori()
                ' The end date is typed only in the first opening. After reopening it must come
                ' back from the database, as the Period assert checks.
                VnesiDatum(m, "txtDatumDo", New Date(2026, 12, 31))
                ' Flour is at 63 in type 2 for the same unit through December: the program refuses it.
                VnesiRed(m, "lstPerCenCeni", 1, {"art", "cena"}, {"txtSifArt", "txtCena"}, {"001001", "60"})
                ' Moving to row 2 leaves row 1 before confirming.
                CType(SqlStandIn.Kontrola(m, "lstPerCenCeni"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "art")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' The refused flour row is overtyped in row 1 with sugar at 69.
                VnesiRed(m, "lstPerCenCeni", 1, {"art", "cena"}, {"txtSifArt", "txtCena"}, {"001002", "69"})
                CType(SqlStandIn.Kontrola(m, "lstPerCenCeni"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "art")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                ' Reopened in a new screen: leaving the grid for the type field marks the emptied screen as changed.
                m.Dispose()
                ' The second opening is a fresh form for the same type and start date.
                Otvori()
                Period = CType(SqlStandIn.Kontrola(m, "txtDatumDo"), DateTimePicker).Value.ToString("yyyy-MM-dd")
                Posle = Redovi(m, "lstPerCenCeni", "art", "imeart", "cena", "tekcena")
                m.Dispose()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Single(Poraka)
        ' The one refusal names article 001001.
        Assert.Contains("001001", Poraka(0))
        Assert.Equal("2026-12-31", Period)
        ' The new price beside the catalogue's current retail price.
        Assert.Equal({"001002|Secer kristal 1kg|69|70"}, Posle.Select(Function(r) Cisto(r)).ToArray())
        ' One save call for type 1, so the refused confirm wrote nothing.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajPerCenCeni @Sifra_TipC='1'")))
    End Sub

    <Fact>
    Public Sub PregledNaPeriodicniCenovnici()
        ' The period runs from 12-12 to 12-31, and type 2 goes into txtTipPerCen.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglPerCen)(Sub()
                                                                      Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pregl_percen", "", "", "", Nothing, Nothing)
                                                                      VnesiDatum(p, "txtOd", New Date(2026, 12, 12))
                                                                      VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                                                                  End Sub, {"txtTipPerCen"}, {"2"}, "Sifra_TipC", "Datum_Od", "Datum_Do", "Sifra_Art", "Cena", "KatCena")
        Assert.Empty(Poraki)
        ' Type 2: flour at 63 through December, against the catalogue's 65. (The review takes its
        ' dates back from their text, read day first: 12-12 reads the same either way.)
        ' Article 920004's price is seed/99g-bazaak.sql's.
        Assert.Equal({"2 2026-12-01 2026-12-31 001001 63 65"}, Redovi.Select(Function(r) Datumi(r)).Where(Function(r) Not r.Contains(" 920004 ")).ToArray())
        ' The period start is passed through as @Datum_Od.
        Assert.Contains("EXEC sp_PregledPerCenCeni @Sifra_TipC=2, @Datum_Od='2026-12-12", Sql.Log())
    End Sub

    ''' <summary>Runs a report screen to the preview with the fields typed in order: the viewer's rows, the given columns joined.</summary>
    Private Function Pecati(Of T As Form)(ByVal Otvori As Action, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        ' Filled inside the lambda. It stays Nothing if the lambda never runs.
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, Otvori,
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                ' btnPreview sends the report to a viewer, unlike the on-screen DataGrid that
                ' Pregled reads.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' The report window is found as a form holding a CrystalReportViewer, and the last
                ' such form in OpenForms is taken.
                Dim Izv As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Any())
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' Each row's chosen columns are joined by spaces with four-decimal zeros removed.
                ' Unlike Pregled, empty rows are not filtered out.
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value).Replace(".0000", "").Replace(",0000", "")))).ToArray()
                ' Closing the viewer keeps later lookups from seeing this window.
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaTipoviPeriodicniCenovnici()
        ' a-pregl_tippercen: the stored types of periodic price lists, code and name (type 1's name
        ' another test changes).
        Dim Redovi As String() = Pecati(Of WTrgP.PodgBezParam)(SqlStandIn.Meni("a-pregl_tippercen"), {}, {}, "Sifra_oe", "Imeorg")
        ' No fields are typed here, so Pecati is given two empty arrays.
        Assert.Empty(Poraki)
        ' Rows of code 94… are seed/99i-bazaak2.sql's.
        Assert.Equal({"1", "2 Akciski ceni Centrala"}, Redovi.Where(Function(r) Not r.StartsWith("94")).Select(Function(r) If(r.StartsWith("1 "), "1", r)).ToArray())
        ' A row starting with '1 ' is compared as '1' alone, and rows starting with 94 are
        ' skipped. The call names the table TipPerCenovnik.
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='TipPerCenovnik'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaDefiniraniAkcii()
        ' a-pregl_akcii of the seeded promotion AK9: its article with quantity, price and discount.
        Dim Redovi As String() = Pecati(Of WTrgP.PodgPreglAkcii)(SqlStandIn.Meni("a-pregl_akcii"), {"txtImeAkc"}, {"AK9"}, "Ozn_Akcija", "Sifra_Art_Osnoven", "ImeArtOsn", "Kolicina", "Cena", "Rabat")
        Assert.Empty(Poraki)
        ' The seeded promotion's one article: 001002 with quantity 20, price 55 and discount 2.
        Assert.Equal({"AK9 001002 Secer kristal 1kg 20 55 2"}, Redovi)
        ' The promotion code reaches the procedure, with no package article.
        Assert.Contains("EXEC sp_Pregl_AkciiPromo @Sifra_Art_Paket=NULL, @Ozn_Akcija='AK9'", Sql.Log())
    End Sub

    ''' <summary>Picks a code in a code list box (as the user picks it from the list) and moves on.</summary>
    Private Shared Sub Odberi(ByVal Ekran As Form, ByVal Ime As String, ByVal Sifra As String)
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.OpstComboBoxSoSifra)
        ' Focus first and move on last, as in Vnesi, so the box's validation sees the code just
        ' picked.
        Lista.Focus()
        Lista.OdberiZapisTocnaSifra(Sifra)
        Ekran.SelectNextControl(Lista, True, True, True, True)
    End Sub

    <Fact>
    Public Sub UsloviPoKanalNaProdazbaSeZacuvuvaat()
        Dim Uslovi As String() = Nothing
        ' a-komercusltip: channel 71's conditions (none yet) open from the button; 4 % within 20
        ' days is saved and found again on reopening.
        Sql.VoEkran(Of WTrgP.ObrKomercUslTip)(Poraki, SqlStandIn.Meni("a-komercusltip"),
            Sub(e)
                ' Channel 71 is picked by its code from the box.
                Odberi(e, "lstKanalProd", "71")
                CType(SqlStandIn.Kontrola(e, "cmdOpsti"), Button).PerformClick()
                Dim m As Form = Application.OpenForms.OfType(Of WTrgP.MaskUslKomercPer)().Single()
                ' The mask opens with confirming off; F5 (or the label beside it) loads the conditions again and allows it.
                Dim Podigni = SqlStandIn.Kontrola(m, "lblPodigni")
                ' OnClick is a protected Control method, so it is reached by reflection with the
                ' NonPublic and Instance flags. Invoking it raises the label's Click event as a
                ' mouse click would.
                Podigni.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Podigni, {EventArgs.Empty})
                VnesiRed(m, "lstStavki", 1, {"rok", "uces"}, {"txtRok", "txtUces"}, {"20", "4"})
                ' Moving to row 2 leaves the typed row 1 before confirming.
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "uces")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                m.Dispose()
                ' Picking the channel again and reopening the conditions shows what was stored.
                Odberi(e, "lstKanalProd", "71")
                CType(SqlStandIn.Kontrola(e, "cmdOpsti"), Button).PerformClick()
                m = Application.OpenForms.OfType(Of WTrgP.MaskUslKomercPer)().Single()
                Uslovi = Redovi(m, "lstStavki", "rok", "uces")
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"20|4"}, Uslovi.Select(Function(r) Cisto(r)).ToArray())
        ' The channel's conditions are saved for client type 'T' with code 71.
        Assert.Contains("@Tip_Sif_Kup='T', @Sif_Kup_Gen='71'", Sql.Log())
    End Sub

    <Fact>
    Public Sub CeniPoGrupiNaOrganizacioniEdinici()
        ' a-ceni_po_grorged of the shops (PL): sugar at 61, 35.56 % over its purchase price of 45.
        Dim Redovi As String() = Pecati(Of WTrgP.PodgCeniPoGOE)(SqlStandIn.Meni("a-ceni_po_grorged"), {"txtGOrgEd", "txtArtOd", "txtArtDo"}, {"PL", "001002", "001002"}, "Sif_GrOrg", "Sifra_Art", "ImeArt", "Cena", "Marza")
        Assert.Empty(Poraki)
        ' Commas become dots, so the margin is compared as (61 − 45) / 45 = 0.35555…, shown as
        ' 35.56, under either decimal separator.
        Assert.Equal({"PL 001002 Secer kristal 1kg 61 35.56"}, Redovi.Select(Function(r) r.Replace(",", ".")).ToArray())
        ' The group typed in txtGOrgEd reaches the procedure as @Sif_GrOrg.
        Assert.Contains("EXEC sp_Pregl_CenGrOrg @Sif_GrOrg='PL'", Sql.Log())
    End Sub

    <Fact>
    Public Sub CenaPoGrupaNaOrganizacioniEdiniciSeZacuvuva()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        ' a-CenGrOrg: juice has no group prices yet; 80 typed in the warehouses' group (MG) is saved.
        Sql.VoEkran(Of WTrgP.MaskCenGrOrg)(Poraki, SqlStandIn.Meni("a-CenGrOrg"),
            Sub(m)
                Vnesi(m, "txtSifArt", "002001")
                Pred = Redovi(m, "lstCenGrOrg", "grorg", "cena")
                ' The MG row's 1-based grid number is its array index plus 1.
                Dim Red As Integer = Array.FindIndex(Pred, Function(r) r.StartsWith("MG|")) + 1
                VnesiRed(m, "lstCenGrOrg", Red, {"cena"}, {"txtCena"}, {"80"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifArt", "002001")
                ' Typing the article again reloads the group prices, now with group names.
                Posle = Redovi(m, "lstCenGrOrg", "grorg", "imegr", "cena")
            End Sub)
        Assert.Empty(Poraki)
        ' Assert.Contains is used because other groups' rows surround MG.
        Assert.Contains("MG|0", Pred.Select(Function(r) Cisto(r)))
        Assert.Contains("MG|Magacini|80", Posle.Select(Function(r) Cisto(r)))
        Assert.Contains("PL|Prodavnici|0", Posle.Select(Function(r) Cisto(r)))
        Assert.Contains("EXEC sp_ZacuvajCenGrOrg @Sifra_Art='002001', @Sif_GrOrg='MG', @Cena=80", Sql.Log())
        ' The article's group prices are removed before the grid is saved again.
        Assert.Contains("EXEC sp_BrisiCenGrOrg @Sifra_art='002001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PeriodicenCenovnikSePrefrlaVoCeniteNaGrupa()
        ' a-percen-grorg: type 2's prices of 12-15 (flour at 63) become the warehouses' (MG) prices,
        ' which a-ceni_po_grorged then shows.
        Sql.VoEkran(Of WTrgP.ObrPerCenGrOrg)(Poraki, SqlStandIn.Meni("a-percen-grorg"),
            Sub(o)
                Vnesi(o, "txtTipPerCen", "2")
                VnesiDatum(o, "txtDatum", New Date(2026, 12, 15))
                Vnesi(o, "txtVaziZaGrOrg", "MG")
                ' cmdObrabotka moves type 2's prices of 12-15 into group MG.
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        ' The result is read through the group price report after the processing screen has
        ' closed.
        Dim Redovi As String() = Pecati(Of WTrgP.PodgCeniPoGOE)(SqlStandIn.Meni("a-ceni_po_grorged"), {"txtGOrgEd", "txtArtOd", "txtArtDo"}, {"MG", "001001", "001001"}, "Sif_GrOrg", "Sifra_Art", "Cena")
        Assert.Empty(Poraki)
        Assert.Equal({"MG 001001 63"}, Redovi)
        ' The type and date typed reach the procedure.
        Assert.Contains("EXEC sp_PerCenGrOrg @Sifra_TipC='2', @Datum='2026-12-15", Sql.Log())
    End Sub

    <Fact>
    Public Sub GrupnaMarzaSeZacuvuvaPoGrupiNaOrganizacioniEdinici()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Ime As String = ""
        ' a-grpmarza: margin group 5 (15 % in the shops, PL) gets 20 % in the warehouses (MG).
        Sql.VoEkran(Of WTrgP.MaskGrpMarza)(Poraki, SqlStandIn.Meni("a-grpmarza"),
            Sub(m)
                Vnesi(m, "txtGrupa_Marza", "5")
                Pred = Redovi(m, "lstMarzi", "grorg", "marza")
                ' The MG row's 1-based grid number is its array index plus 1.
                Dim Red As Integer = Array.FindIndex(Pred, Function(r) r.StartsWith("MG|")) + 1
                VnesiRed(m, "lstMarzi", Red, {"marza"}, {"txtMarza"}, {"20"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtGrupa_Marza", "5")
                ' Reopening fills the group's name from the database.
                Ime = SqlStandIn.Kontrola(m, "txtIme_GrM").Text
                Posle = Redovi(m, "lstMarzi", "grorg", "marza")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Pijalaci", Ime)
        Assert.Contains("MG|0", Pred.Select(Function(r) Cisto(r)))
        Assert.Contains("MG|20", Posle.Select(Function(r) Cisto(r)))
        ' PL's 15 stays as it was.
        Assert.Contains("PL|15", Posle.Select(Function(r) Cisto(r)))
        ' The save carries the group, its name, the unit group MG and the new 20.
        Assert.Contains("EXEC sp_ZacuvajGrpMarza @Grupa_Marza='5', @Ime_GrM='Pijalaci', @Sif_GrOrg='MG', @Proc_Marza=20", Sql.Log())
    End Sub
    <Fact>
    Public Sub TipNaPeriodicenCenovnikZaSiteOrganizacioniEdinici()
        ' a-tippercen: new type 93 takes every unit with "Site OE (F4)" (Predlozi), is saved and
        ' typed again: it holds for the units listed, unit 93 among them.
        Dim Predlozeni As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskTipPerCenovnik)(Poraki, SqlStandIn.Meni("a-tippercen"),
            Sub(m)
                Vnesi(m, "txtSifra", "93")
                Vnesi(m, "txtIme", "Site edinici")
                Vnesi(m, "txtPrioritet", "5")
                Vnesi(m, "txtTipCen", "1")
                Vnesi(m, "txtDanCena", "D")
                ' cmdPredlozi fills the grid with units before anything is saved.
                CType(SqlStandIn.Kontrola(m, "cmdPredlozi"), Button).PerformClick()
                Predlozeni = Redovi(m, "lstStavki", "orged", "imeorg")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra", "93")
                Posle = Redovi(m, "lstStavki", "orged", "imeorg")
                m.Dispose()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("1|Centrala", Predlozeni)
        Assert.Contains("93|Pekara 93", Predlozeni)
        ' Assert.Equal on arrays compares order too, so the same rows must come back in the same
        ' order.
        Assert.Equal(Predlozeni, Posle)
        ' Unit 93 is saved on its own row of the type.
        Assert.Contains("EXEC sp_ZacuvajTipPerCenVaziZa @Sifra_TipC='93', @Sif_GrOrg=NULL, @Sifra_OE='93'", Sql.Log())
    End Sub

    <Fact>
    Public Sub RazlikaVoProdazbaGiPrevzemaZalihataSoPlanskiteCeni()
        ' a-vnes_razlprod, Prevzemi: unit 93 on 1.6.2027 has 40 bread 930001 in stock, whose planned
        ' price (group G93) goes from 30 to 33 that day; saved, the difference is 40 x 3.
        Dim Broj As String = "", Prevzemeni As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskRazlProd)(Poraki, SqlStandIn.Meni("a-vnes_razlprod"),
            Sub(m)
                Vnesi(m, "txtSifOE", "93")
                Broj = SqlStandIn.Kontrola(m, "txtBrDok").Text
                Vnesi(m, "txtBrDok", Broj)
                ' The document date is a DatumTextBox set through Value, with the same focus and
                ' move steps as the other fields.
                Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum_Dok"), WTrgP.DatumTextBox)
                Datum.Focus()
                Datum.Value = New Date(2027, 6, 1)
                m.SelectNextControl(Datum, True, True, True, True)
                ' btnPrevzemi fills the items from the unit's stock for that date, with the old
                ' and new planned prices.
                CType(SqlStandIn.Kontrola(m, "btnPrevzemi"), Button).PerformClick()
                Prevzemeni = Redovi(m, "lstStavki", "sifart", "imeart", "kolic", "staracena", "novacena").Select(Function(r) Cisto(r)).ToArray()
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifOE", "93")
                Vnesi(m, "txtBrDok", Broj)
                Posle = Redovi(m, "lstStavki", "sifart", "kolic", "staracena", "novacena", "vlez").Select(Function(r) Cisto(r)).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"930001|Leb 93|40|30|33"}, Prevzemeni)
        ' 40 × (33 − 30) = 120 is expected in vlez after saving and reopening.
        Assert.Equal({"930001|40|30|33|120"}, Posle)
        ' The stock is taken for unit 93 on 2027-06-01, matched up to the day.
        Assert.Contains("EXEC sp_Zemi_Zaliha_PlanskiCeni @Sifra_oe='93', @Datum='2027-06-01", Sql.Log())
    End Sub


    <Fact>
    Public Sub AkcijaSoPaketIPodelbaSeProveruvaSoDrugiteAkcii()
        ' With Konfig AkciiPodelKup 1 and AkciiKolicOgr D (a-konfigizm), a-vnes_akciipromo checks a
        ' new promotion against the others: AK922 of division 92 from 10 to 20 December 2026, 5 of
        ' yogurt 920003; with the package 920002, which AK92 has, it is refused; with 920001 it is
        ' saved, after the warning that AK92 of the same division and period has 920003.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         ' Each call runs the configuration screen once, with the field name, size
                         ' 1, the value and txtAkcija 'D'.
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        ' Two statements separated by a colon set both settings before the promotion screen opens.
        Konfig("AkciiPodelKup", "1") : Konfig("AkciiKolicOgr", "D")
        ' Messages from the configuration runs are dropped so that only the promotion's messages
        ' are counted.
        Poraki.Clear()
        Dim PoPaket As Integer = 0
        ' Finally puts both settings back to empty even if the promotion run throws, because the
        ' shared database would otherwise carry them into later tests.
        Try
            Sql.VoEkran(Of WTrgP.MaskAkciiPromo)(Poraki, SqlStandIn.Meni("a-vnes_akciipromo"),
                Sub(m)
                    Vnesi(m, "txtSifra", "AK922")
                    Vnesi(m, "txtAktivna", "D")
                    VnesiDatum(m, "txtDatumPoc", New Date(2026, 12, 10))
                    VnesiDatum(m, "txtDatumKraj", New Date(2026, 12, 20))
                    Dim Podelba = CType(SqlStandIn.Kontrola(m, "lstSifra_Podelba"), ComboBox)
                    Podelba.Focus()
                    ' The division is picked as the OpstSifrovnik item whose trimmed Sifra is 92;
                    ' First throws if no such item exists.
                    Podelba.SelectedItem = Podelba.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(o) o.Sifra.Trim() = "92")
                    m.SelectNextControl(Podelba, True, True, True, True)
                    Vnesi(m, "txtOpis", "Akcija 93")
                    Vnesi(m, "txtSifArtPakG", "920002")
                    Vnesi(m, "txtKolAkcPaket", "50")
                    ' Row 1 is the base article 920003, quantity 5, price 45, discount 0.
                    VnesiRed(m, "lstStavki", 1, {"osn", "kol", "cena", "rab"}, {"txtSifArtOsn", "txtKolicina", "txtCena", "txtRabat"}, {"920003", "5", "45", "0"})
                    ' Moving to row 2 leaves row 1 before confirming.
                    CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "osn")
                    CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                    ' DoEvents runs pending window messages, so a message raised by the confirm is
                    ' counted before PoPaket is read.
                    Application.DoEvents()
                    ' The count after the first confirm; one message, the refusal of package
                    ' 920002, is expected.
                    PoPaket = Poraki.Count
                    Vnesi(m, "txtSifArtPakG", "920001")
                    ' The second confirm carries package 920001, with everything else unchanged.
                    CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                    Application.DoEvents()
                    m.Dispose()
                End Sub)
        Finally
            ' Both settings are reset to empty, whether or not the run succeeded.
            Konfig("AkciiPodelKup", "") : Konfig("AkciiKolicOgr", "")
        End Try
        Dim Log As String = Sql.Log()
        ' The package check ran for 920002 on this promotion.
        Assert.Contains("EXEC sp_ProvImaArtAkcPak @Sifra_Art_Paket='920002', @Ozn_Akcija='AK922'", Log)
        Assert.Contains("EXEC sp_ProvImaAkcijaVoPeriodZaPodel @Datum_Poc=", Log)
        ' One message refusing the package, one warning about AK92's article on the second try.
        Assert.Equal(1, PoPaket)
        ' One more message on top of PoPaket's one gives 2 in all.
        Assert.Equal(2, Poraki.Count)
        ' IndexOf finds the first occurrence of each text. The save must come after the package
        ' check for 920001, so it followed the second attempt.
        Assert.True(Log.IndexOf("EXEC SP_ZacuvajAkcijaPromo @Ozn_Akcija='AK922'") > Log.IndexOf("@Sifra_Art_Paket='920001', @Ozn_Akcija='AK922'"))
        Assert.Contains("EXEC SP_ZacuvajAkcijaPromo @Ozn_Akcija='AK922'", Log)
        ' Once the promotion is saved, its quantities are stored under package 920001.
        Assert.Contains("EXEC sp_ZacuvajAkciiKolic @Ozn_Akcija='AK922', @Sifra_Art_Paket='920001'", Log)
    End Sub
End Class
