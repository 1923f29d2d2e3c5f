' Tests that open program screens by menu code, type into fields and click buttons as a user
' would, then check what the screens show, which windows they raised, and which statements reached
' the database. Each test runs its steps inside Sql.VoEkran, either directly or through VoMaska,
' with Poraki collecting the windows raised. Vnesi, Klikni and VnesiRed find controls by name
' through SqlStandIn.Kontrola. RedoviNaPregled, Redovi and Izvestaj flatten grids into strings for
' comparison. The lot test changes database rows itself and puts them back in a Finally block.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Projects (the overview and the situation print of MeniDof75), objects, and the cleaning and
''' processing records (seed 98r-proekti.sql, unit 56; project 004300 of seed 98g-akcii.sql read only).
''' </summary>
<Collection("WTrgP")>
Public Class ProektiTests
    ''' <summary>
    ''' The collection fixture that every test uses for VoEkran, Log and ImeServer.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so this list starts empty per test and
    ''' Assert.Empty or Assert.Single count only that test's windows.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' xUnit passes in the fixture shared by the "WTrgP" collection, whose tests do not run in
    ''' parallel with each other.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Focus comes first so that SelectNextControl below really leaves the field, and leaving
        ' is what raises its validation events.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments mean: forward, tab stops only, nested controls, wrap around.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        ' Throws InvalidCastException if the named control is not a Button.
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>The rows of the grid report window (output "G"), as Koloni joined by blanks (closed after reading).</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        ' Last() picks the newest report window. It throws if the screen opened none.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' Rows come through the grid's CurrencyManager, so they follow the grid's bound list
        ' order. Rows whose first column is empty start with a blank and are dropped. For example,
        ' FraNar "N", unit 43, document 55, number 1 and client 000001 give "N 43 55 1 000001".
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        ' Closing the window keeps a later Last() call from finding this one again.
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Runs Rabota on the screen of the menu code; every window the program shows is written down in Poraki.</summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        ' The last lambda receives each window shown and clicks its KopceDA button.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  ' The screen is closed inside the same lambda, so it
                                                  ' does not remain among the open forms after the
                                                  ' test.
                                                  Maska.Close()
                                              End Sub, Sub(m) Klikni(m, "KopceDA"))
    End Sub

    ' Project 004300 (seed 98g-akcii.sql): order 43/55/1 of 1.7.2027, receipt 43/20/1 of 8.7 and sale 43/10/4 of 20.7.
    <Fact>
    Public Sub PregledNaDokumentitePoProekt()
        ' Assigned inside the lambda and read after VoMaska returns.
        Dim Rez As String() = Nothing
        VoMaska("a-preglproekti", Sub(p)
                                      ' Unit 43 in place of the preset unit group M+P+K, which the stand-in does not hold: left
                                      ' with it, the screen fails the group's lookup and will not close.
                                      Vnesi(p, "txtOrgEd", "43")
                                      Vnesi(p, "txtProekt", "004300")
                                      ' Checking chSite before cmdPrikazi is part of the request
                                      ' whose rows are read next.
                                      CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                                      Klikni(p, "cmdPrikazi")
                                      Rez = RedoviNaPregled("FraNar", "Sifra_OE", "Sifra_Dok", "Broj_Dok", "Sifra_Kup")
                                  End Sub)
        Assert.Empty(Poraki)
        ' The three rows are order 43/55/1, receipt 43/20/1 and sale 43/10/4 in the grid's order,
        ' each followed by its client code.
        Assert.Equal({"N 43 55 1 000001", "F 43 20 1 000002", "F 43 10 4 000001"}, Rez)
        ' The project travels as the integer 4300, so the leading zeros of "004300" are dropped,
        ' while the unit stays the quoted string '43'.
        Assert.Contains("EXEC sp_proekt_pregl_dok @Sifra_OE='43', @Broj_Proekt=4300", Sql.Log())
    End Sub

    <Fact>
    Public Sub ObjektSeZacuvuvaOtvoraIMenuva()
        ' a-kobjekt: client 000001's object 56 without a name is refused; named and saved, typed again it shows
        ' what was saved; its address changed and saved, typed again it shows the new one.
        Dim Prvo As String = Nothing, Vtoro As String = Nothing
        ' Typing client and object is both how a new object starts and how a saved one is loaded
        ' again.
        Dim Klucot = Sub(m As Form)
                         Vnesi(m, "txtSifKom", "000001")
                         Vnesi(m, "txtSifObj", "56")
                     End Sub
        VoMaska("a-kobjekt", Sub(m)
                                 Klucot(m)
                                 ' This first confirm has no name yet, which raises the single
                                 ' refusal window checked below.
                                 Klikni(m, "cmdPotv")
                                 Vnesi(m, "txtIme", "Magacin Centar")
                                 Vnesi(m, "txtAdresa", "Ulica 56")
                                 Vnesi(m, "txtMesto", "Skopje")
                                 Klikni(m, "cmdPotv")
                                 ' Typing the key again reloads what was just saved, so Prvo reads
                                 ' stored values rather than the typed ones.
                                 Klucot(m)
                                 Prvo = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtAdresa").Text & "|" & SqlStandIn.Kontrola(m, "txtMesto").Text
                                 Vnesi(m, "txtAdresa", "Ulica 57")
                                 Klikni(m, "cmdPotv")
                                 Klucot(m)
                                 Vtoro = SqlStandIn.Kontrola(m, "txtAdresa").Text
                             End Sub)
        ' Exactly one window means both saves and the change went through without complaint.
        Assert.Single(Poraki)
        Assert.Contains("NevnesenoPoleIme", Poraki(0))
        Assert.Equal("Magacin Centar|Ulica 56|Skopje", Prvo)
        Assert.Equal("Ulica 57", Vtoro)
        Assert.Contains("EXEC SP_ZacuvajKObj @Sifra_Kup='000001', @Sifra_obj=56, @ImeObj='Magacin Centar'", Sql.Log())
        ' The second save of the same key goes through SP_IzmeniKObj, not SP_ZacuvajKObj, and
        ' carries the new address.
        Assert.Contains("EXEC SP_IzmeniKObj @Sifra_Kup='000001', @Sifra_obj=56, @ImeObj='Magacin Centar', @ImeObj2='', @Adresa='Ulica 57'", Sql.Log())
    End Sub

    <Fact>
    Public Sub VtoriotTelefonNaObjektotSeZacuvuva()
        ' a-kobjekt: client 000001's object 58 saved with a second telephone, typed again it shows that number.
        Dim Tel2 As String = Nothing
        ' Object 58 keeps this test apart from the object 56 saved in the test above.
        Dim Klucot = Sub(m As Form)
                         Vnesi(m, "txtSifKom", "000001")
                         Vnesi(m, "txtSifObj", "58")
                     End Sub
        VoMaska("a-kobjekt", Sub(m)
                                 Klucot(m)
                                 Vnesi(m, "txtIme", "Magacin Sever")
                                 Vnesi(m, "txtTel1", "02 111 222")
                                 Vnesi(m, "txtTel2", "02 333 444")
                                 Klikni(m, "cmdPotv")
                                 Klucot(m)
                                 Tel2 = SqlStandIn.Kontrola(m, "txtTel2").Text
                             End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("02 333 444", Tel2)
        ' Both telephones go in the same statement, so the second is stored alongside the first.
        Assert.Contains("@Tel1='02 111 222', @Tel2='02 333 444'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SpremacSeZacuvuvaIPovtornoOtvora()
        ' a-spremac: preparer S56 without a name is refused; named and saved, typed again it shows the name.
        Dim Ime As String = Nothing
        VoMaska("a-spremac", Sub(m)
                                 Vnesi(m, "txtSifra", "S56")
                                 ' Confirming with a code but no name raises the one window that
                                 ' Assert.Single checks.
                                 Klikni(m, "cmdPotv")
                                 Vnesi(m, "txtIme", "Spremac 56")
                                 Klikni(m, "cmdPotv")
                                 ' The code is cleared and typed again, and txtIme is then read
                                 ' from what the screen loads for S56.
                                 Vnesi(m, "txtSifra", "")
                                 Vnesi(m, "txtSifra", "S56")
                                 Ime = SqlStandIn.Kontrola(m, "txtIme").Text
                             End Sub)
        Assert.Single(Poraki)
        Assert.Contains("Imespremac", Poraki(0))
        Assert.Equal("Spremac 56", Ime)
        Assert.Contains("EXEC sp_ZacuvajSpremac @Sif_Spremac='S56', @ImeSpremac='Spremac 56'", Sql.Log())
    End Sub

    ''' <summary>Types one grid row cell by cell as a user does, then moves back to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Koloni(i) pairs with Polinja(i) and Vrednosti(i). The loop runs over Koloni, so the
        ' other two arrays must be at least as long.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Moves the list to the cell, then the named edit field below receives the value for
            ' that cell.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' With Red = 1 and a single column, as in the change test, this is the cell just typed.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Rows are numbered from 1 and Pole takes column then row. A row whose fields are all
        ' blank becomes only bars, for example "|" for two columns, trims to "" and is dropped.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub ZapisnikZaPrerabotkaSeZacuvuvaIPovtornoOtvora()
        ' a-zprerab: unit 56's record 1 of 15.3.2027 makes 8 kg salad 005601 of 10 kg cabbage 005602; saved (the
        ' work order and its consumption 56/191/1 and production 56/192/1) and typed again it shows both lists.
        Dim Broj As String = "", Proizvodi As String() = Nothing, Surovini As String() = Nothing
        VoMaska("a-zprerab", Sub(m)
                                 Vnesi(m, "txtSifOETros", "56")
                                 ' Once unit 56 is entered the screen fills in the next record
                                 ' number. It is read here and asserted to be "1".
                                 Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                                 Broj = Pole.Text
                                 ' The field is left untouched so the proposed number is kept.
                                 m.SelectNextControl(Pole, True, True, True, True)
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatDok"), WTrgP.DatumTextBox)
                                 Datum.Focus()
                                 ' The date is set through DatumTextBox.Value with focus in and
                                 ' out, like the text fields.
                                 Datum.Value = New Date(2027, 3, 15)
                                 m.SelectNextControl(Datum, True, True, True, True)
                                 Vnesi(m, "txtSifOEProiz", "56")
                                 ' Materials go in lstStavki2 and products in lstStavki. Each grid
                                 ' gets its own edit fields.
                                 VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"005602", "10"})
                                 VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"005601", "8"})
                                 Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button)
                                 ' Focus moves off the grid, and DoEvents lets the messages this
                                 ' raises run before the click saves.
                                 Kopce.Focus()
                                 Application.DoEvents()
                                 Kopce.PerformClick()
                                 ' Typing unit and number again reopens the saved record, so both
                                 ' lists below come from the database.
                                 Vnesi(m, "txtSifOETros", "56")
                                 Vnesi(m, "txtBrRabNal", Broj)
                                 Proizvodi = Redovi(m, "lstStavki", "sifart", "imeart", "kolic")
                                 Surovini = Redovi(m, "lstStavki2", "sifart", "imeart", "kolic")
                             End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("1", Broj)
        ' Quantities read back with four decimals, so 8 shows as "8.0000".
        Assert.Equal({"005601|Salata mesana|8.0000"}, Proizvodi)
        Assert.Equal({"005602|Zelka sveza|10.0000"}, Surovini)
        Assert.Contains("EXEC sp_DajMaxBrDokZP @Sifra_OETros='56'", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajRabNal @Sifra_oeRab=56, @Broj_RabN=1 OUTPUT, @Datum_Otv='2027-03-15", Sql.Log())
        ' The production line is document 192 with direction 'V', holding product 005601 with
        ' quantity 8.
        Assert.Contains("@Sifra_dok=192, @Broj_Dok=1, @Sifra_Prim=NULL, @Imadodatna=NULL, @RBr=1, @VlIzl='V', @Sifra_art='005601', @Kolic=8", Sql.Log())
    End Sub

    ''' <summary>The rows of the report window the screen opened in the viewer (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal Red As Func(Of DataGridViewRow, String)) As String()
        ' Same lookup as RedoviNaPregled, but the rows are read from the DataGridView inside the
        ' report viewer. Each Single() throws unless exactly one is found.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' Project 005600's situations (seed): 1 of 30.4.2027 (100 m3 digging, 20 m3 concrete), 2 of 31.5.2027 (50 and 30).
    <Fact>
    Public Sub PecatenjeNaSituacija()
        Dim Rez As String() = Nothing
        VoMaska("a-pec-situacija", Sub(p)
                                       Vnesi(p, "txtBrProekt", "5600")
                                       Vnesi(p, "txtBrSituacija", "2")
                                       ' Preview sends the report to the viewer window that
                                       ' Izvestaj reads.
                                       CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                                       Klikni(p, "cmdPrikazi")
                                       ' Numeric cells are formatted with "0.##", so 150000.00
                                       ' becomes "150000" and 12.50 becomes "12.5". Other cells
                                       ' are taken as text.
                                       Rez = Izvestaj(Function(r) String.Join(" ", {"Pozicija", "Kolic_Pret", "Kolic", "Kolic_Kumul", "Iznos", "Iznos_Kumul"}.
                                                          Select(Function(k) If(IsNumeric(r.Cells(k).Value), CDec(r.Cells(k).Value).ToString("0.##"), Convert.ToString(r.Cells(k).Value)))))
                                   End Sub)
        ' The one other window is the program's choice of cumulative or single situation (IzborOpstOpt),
        ' closed unanswered: cumulative.
        Assert.Equal({""}, Poraki)
        ' The digging row reads 100 before plus 50 now makes 150 cumulative, and 15000 / 50 =
        ' 45000 / 150 = 300 per m3. The concrete row reads 20 + 30 = 50, at 150000 / 30 = 250000 /
        ' 50 = 5000.
        Assert.Equal({"Iskop zemja 100 50 150 15000 45000", "Beton MB30 20 30 50 150000 250000"}, Rez)
        ' Kumul 'D' follows from the choice window left unanswered. The situation number is sent
        ' as the string '2'.
        Assert.Contains("EXEC sp_Situacija_Pecatenje @Broj_Proekt=5600, @Broj_Situacija='2', @Kumul='D'", Sql.Log())
        Assert.Contains("EXEC sp_Situacija_Pecatenje_Sum @Broj_Proekt=5600, @Broj_Situacija='2', @Iznos_So_DDV=NULL OUTPUT", Sql.Log())
    End Sub
    <Fact>
    Public Sub ZapisnikZaPrerabotkaSeMenuvaIBrise()
        ' a-zprerab: unit 93's record of 20.5.2027 (10 kg flour 930002 into 8 bread 930001) saved,
        ' typed again and changed to 9 bread (its items' characteristics are removed and written
        ' again), typed again, then deleted: typed again it is empty.
        Dim Broj As String = "", PoIzmena As String() = Nothing, PoBrisenje As String() = Nothing
        VoMaska("a-zprerab", Sub(m)
                                 Vnesi(m, "txtSifOETros", "93")
                                 Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                                 Broj = Pole.Text
                                 m.SelectNextControl(Pole, True, True, True, True)
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatDok"), WTrgP.DatumTextBox)
                                 Datum.Focus()
                                 Datum.Value = New Date(2027, 5, 20)
                                 m.SelectNextControl(Datum, True, True, True, True)
                                 Vnesi(m, "txtSifOEProiz", "93")
                                 VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"930002", "10"})
                                 VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"930001", "8"})
                                 ' Saves, then reopens the record by unit and the number read
                                 ' earlier, so what follows sees stored values.
                                 Dim Potvrdi = Sub()
                                                   Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button)
                                                   Kopce.Focus()
                                                   Application.DoEvents()
                                                   Kopce.PerformClick()
                                                   Vnesi(m, "txtSifOETros", "93")
                                                   Vnesi(m, "txtBrRabNal", Broj)
                                               End Sub
                                 ' The first save creates the record.
                                 Potvrdi()
                                 ' Only the quantity of row 1 is retyped, so the article stays
                                 ' 930001.
                                 VnesiRed(m, "lstStavki", 1, {"kolic"}, {"txtKolic"}, {"9"})
                                 Potvrdi()
                                 PoIzmena = Redovi(m, "lstStavki", "sifart", "kolic")
                                 ' Poraki is asserted empty below, so the delete raises no window.
                                 ' Reopening afterwards finds no rows.
                                 Klikni(m, "cmdBrisi")
                                 Vnesi(m, "txtSifOETros", "93")
                                 Vnesi(m, "txtBrRabNal", Broj)
                                 PoBrisenje = Redovi(m, "lstStavki", "sifart", "kolic")
                             End Sub)
        Assert.Empty(Poraki)
        ' The changed quantity 9 reads back as "9.0000".
        Assert.Equal({"930001|9.0000"}, PoIzmena)
        Assert.Empty(PoBrisenje)
        Assert.Contains("EXEC sp_BrisiStaRabN_Karakt @RabNalId=", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZapisnikZaPrerabotkaPrevzemaSuroviniOdPriemnica()
        ' a-zprerab, "Prevzemi": unit 93's receipts of the last five days are listed (receipt 93/20/2 of
        ' yesterday, from Kupuvac); picked, its 25 kg flour 930002 fill the materials' grid.
        Dim Lista As String() = Nothing, Surovini As String() = Nothing, Dobav As String = Nothing
        ' VoEkran is typed with frmMatic here, and the second lambda handles that picker instead
        ' of clicking KopceDA. The screen is opened directly, so it is closed explicitly.
        Sql.VoEkran(Of WTrgP.frmMatic)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zprerab", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOETros", "93")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                m.SelectNextControl(Pole, True, True, True, True)
                ' cmdPredlDokPotr opens the picker window handled by the second lambda.
                Klikni(m, "cmdPredlDokPotr")
                Surovini = Redovi(m, "lstStavki2", "sifart", "imeart", "kolic")
                Dobav = SqlStandIn.Kontrola(m, "txtDobav").Text
                m.Close()
            End Sub,
            Sub(p)
                Dim l = CType(SqlStandIn.Kontrola(p, "lsvMatic"), WTrgP.NasLstEd)
                ' Rows are numbered from 1 up to BrojNaRedici. Each row gives client name,
                ' document code and number.
                Lista = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("ImeKup", r).Trim() & "|" & l.Pole("Sifra_dok", r).Trim() & "|" & l.Pole("Broj_dok", r).Trim()).ToArray()
                l.OdiNaRedicaKolona(1, "DokrID")
                ' The non-public JaviPrifateno of the list is invoked by reflection on row 1. If
                ' it were renamed, GetMethod would return Nothing and Invoke would throw.
                l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Kupuvac|20|2"}, Lista)
        Assert.Equal({"930002|Brasno 93|25.0000"}, Surovini)
        ' Trim is applied because the field text may be padded.
        Assert.Equal("Kupuvac", Dobav.Trim())
    End Sub

    <Fact>
    Public Sub ZapisnikZaPrerabotkaPrevzemaLotoviKajEdinicaSoLotovi()
        ' Unit 93 keeping lots (OrgEd LotoviIma D): a-zprerab's "Prevzemi" of receipt 93/20/2, whose
        ' warehouse items hold its 25 kg flour 930002 in lots L-A (10) and L-B (15): a row a lot.
        Dim Surovini As String() = Nothing
        Dim Izvrsi = Sub(Tekst As String)
                         ' Each statement opens its own connection to the fixture's server. With
                         ' Pooling=false, disposing the connection really closes it.
                         Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
                               k As New SqlClient.SqlCommand(Tekst, v)
                             v.Open()
                             k.ExecuteNonQuery()
                         End Using
                     End Sub
        Izvrsi("UPDATE OrgEd SET LotoviIma = 'D' WHERE Sifra_OE = 93")
        ' INSERT…SELECT finds the receipt's DokrID by unit, document and number. If the receipt is
        ' missing, nothing is inserted.
        Izvrsi("INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr) SELECT DokrID, 1, 93, 'V', '930002', 10, 0, 'L-A' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 2")
        ' The two lots hold 10 and 15, the receipt's 25 kg in total.
        Izvrsi("INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr) SELECT DokrID, 2, 93, 'V', '930002', 15, 0, 'L-B' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 2")
        ' Finally removes both lot rows and sets LotoviIma back to NULL even when the screen
        ' throws, so later tests in the collection do not see lots.
        Try
            Sql.VoEkran(Of WTrgP.frmMatic)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zprerab", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOETros", "93")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    m.SelectNextControl(Pole, True, True, True, True)
                    Klikni(m, "cmdPredlDokPotr")
                    ' kontrser is the column the lot number shows in.
                    Surovini = Redovi(m, "lstStavki2", "sifart", "kolic", "kontrser")
                    m.Close()
                End Sub,
                Sub(p)
                    Dim l = CType(SqlStandIn.Kontrola(p, "lsvMatic"), WTrgP.NasLstEd)
                    l.OdiNaRedicaKolona(1, "DokrID")
                    l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
                End Sub)
        Finally
            Izvrsi("DELETE FROM MagStavr WHERE Sifra_Oe = 93 AND LotBr IN ('L-A', 'L-B')")
            Izvrsi("UPDATE OrgEd SET LotoviIma = NULL WHERE Sifra_OE = 93")
        End Try
        Assert.Empty(Poraki)
        ' One materials row per lot, in order: 10 from L-A and 15 from L-B.
        Assert.Equal({"930002|10.0000|L-A", "930002|15.0000|L-B"}, Surovini)
        Assert.Contains("EXEC SP_PodigniMagStavr_DokrID1 @DokrID=", Sql.Log())
    End Sub

End Class
