Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The document prints and the Konfig-switched reports of the material area (IzvMater*) that called
''' a procedure the stand-in lacked: each screen opened from its menu code, the document or the
''' filters typed, the option chosen (a Konfig column set first as a-konfigizm would, and set back),
''' then Prikazi; the rows read back from the report window. The rows come from
''' seed/99j-izvmater2.sql (unit 95, March 2028, client 009510, articles 95xxxx).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMater2OpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal p As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    Private Shared Sub Klikni(ByVal p As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(p, Ime), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' The viewer's pages (one page a table: the report's, then its subreports'), each as its rows of
    ''' column name and value; the window is closed.
    ''' </summary>
    Private Shared Function Strani() As List(Of List(Of Dictionary(Of String, Object)))
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of List(Of Dictionary(Of String, Object)))
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            Rez.Add(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                    Select(Function(r) Mreza.Columns.Cast(Of DataGridViewColumn)().ToDictionary(Function(k) k.Name, Function(k) r.Cells(k.Index).Value)).ToList())
            Strana += 1
        Loop
        Izv.Close()
        Return Rez
    End Function

    ''' <summary>The rows of the pages that have the given columns, those columns joined.</summary>
    Private Shared Function Redovi(ByVal Tabeli As List(Of List(Of Dictionary(Of String, Object))), ParamArray Koloni() As String) As String()
        Return Tabeli.SelectMany(Function(t) t).Where(Function(r) Koloni.All(Function(k) r.ContainsKey(k))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>The viewer's rows with the given columns (see Strani); the window is closed.</summary>
    Private Shared Function VoPregled(ParamArray Koloni() As String) As String()
        Return Redovi(Strani(), Koloni)
    End Function

    ''' <summary>How many times the stand-in has answered 2812 so far.</summary>
    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>Sets Konfig columns (name, value pairs; Nothing clears one) as a-konfigizm would.</summary>
    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", If(CObj(Pola(i + 1)), DBNull.Value))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>a-ispfakt: unit 95, the type and number typed, Prikazi (to the viewer).</summary>
    Private Shared Sub Faktura(ByVal p As Form, ByVal Tip As String, ByVal Broj As String)
        Vnesi(p, "txtOrgEd", "95")
        Vnesi(p, "txtSifraDok", Tip)
        Vnesi(p, "txtBrDok", Broj)
        Klikni(p, "cmdPrikazi")
    End Sub

    ''' <summary>
    ''' a-ispfakt, the collective invoice 95/955/9501 (a type with Dali_Accru D): as an invoice and as a
    ''' loading list ("Tovaren list"), both list the items of its two delivery notes.
    ''' </summary>
    <Fact>
    Public Sub ZbirnaFakturaSePecatiKakoFakturaITovarenList()
        Dim Fakt As String() = Nothing, Tovar As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
            Sub(p)
                Faktura(p, "955", "9501")
                Fakt = VoPregled("Sifra_Art", "Kolic", "Ispratnica")
                Stikliraj(p, "optTovList", True)
                Klikni(p, "cmdPrikazi")
                Tovar = VoPregled("Sifra_Art", "Kolic", "Ispratnica")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PodigniDokrZbSite @Sifra_OE=95, @Sifra_Dok=955, @Broj_Dok=9501", Sql.Log())
        Assert.Equal({"950003 8 954/9503", "950003 4 954/9504", "950001 10 954/9504"}, Fakt)
        Assert.Equal(Fakt, Tovar)
    End Sub

    ''' <summary>
    ''' a-ispfakt, invoice 95/10/9501 with the Konfig columns that add subreports under it: the order
    ''' line left undelivered (DaliNeispArt), the ordered articles not realised (PrikNerealizArt), the
    ''' packaging (PrikAmbal: 2 crates for 20 pieces) and the serial numbers (MatDokSoSerBr); then the
    ''' vehicle invoice 95/10/9502 with VozDokrAltBr, its vehicle's data under it.
    ''' </summary>
    <Fact>
    Public Sub FakturaSoPodizvestaiteOdKonfig()
        Dim Neispor As String() = Nothing, Nereal As String() = Nothing, Amb As String() = Nothing, Ser As String() = Nothing
        Dim Voz As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("DaliNeispArt", "D", "PrikNerealizArt", "D", "PrikAmbal", "D", "MatDokSoSerBr", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Faktura(p, "10", "9501")
                    Dim t = Strani()
                    Neispor = Redovi(t, "Sifra_Art", "Kolic_Nar", "Kolic_Real")
                    Nereal = Redovi(t, "Sifra_Art", "Naracano", "Nerealizirano")
                    Amb = Redovi(t, "Sifra_Amb", "Kolic", "Tezina")
                    Ser = Redovi(t, "Sifra_Art", "KontrSer", "KontrSerExt")
                End Sub)
            Konfig("DaliNeispArt", Nothing, "PrikNerealizArt", Nothing, "PrikAmbal", Nothing, "MatDokSoSerBr", Nothing, "VozDokrAltBr", "D")
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Faktura(p, "10", "9502")
                    Voz = VoPregled("Sifra_Art", "BrSasija", "Registracija")
                End Sub)
        Finally
            Konfig("DaliNeispArt", Nothing, "PrikNerealizArt", Nothing, "PrikAmbal", Nothing, "MatDokSoSerBr", Nothing, "VozDokrAltBr", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"950001 25.0000 20.0000"}, Neispor)
        Assert.Equal({"950001 25 5"}, Nereal)
        Assert.Equal({"950009 2 1"}, Amb)
        Assert.Equal({"950001 SR-9501 EXT-9501"}, Ser)
        Assert.Equal({"950002 SAS-9502 SK-9502-AA"}, Voz)
    End Sub

    ''' <summary>
    ''' a-ispfakt, invoice 146/10/1 (seed 99zz-izv2.sql), saved for liquidation and not yet liquidated:
    ''' as an invoice and as a loading list, the program says so (its own message, MsgOpst) and opens no
    ''' report.
    ''' </summary>
    <Fact>
    Public Sub NelikvidiranaFakturaNeSePecati()
        Dim Pred As Integer = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Count()
        Dim Prozorci As Integer
        Dim Kazani As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-ispfakt", "", "", "", Nothing, Nothing)
                Vnesi(p, "txtOrgEd", "146")
                Vnesi(p, "txtSifraDok", "10")
                Vnesi(p, "txtBrDok", "1")
                Klikni(p, "cmdPrikazi")
                Stikliraj(p, "optTovList", True)
                Klikni(p, "cmdPrikazi")
                Prozorci = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Count()
                Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Skip(Pred).ToList().ForEach(Sub(f) f.Close())
                p.Close()
            End Sub, Sub(m) Kazani.Add(m.Poraka.Trim()))

        Assert.Empty(Poraki)
        Assert.Equal({"Dok ne likvid", "Dok ne likvid"}, Kazani)
        Assert.Equal(Pred, Prozorci)
    End Sub

    ''' <summary>
    ''' a-pregl-zbdok "Pec komdok hrana": unit 95's collective invoices of type 955 in March 2028, each
    ''' printed as the commercial document for food: 95/955/9501 with its notes' 12 kg of meat 950003
    ''' and 10 pieces of 950001.
    ''' </summary>
    <Fact>
    Public Sub KomercijalenDokumentZaHranaOdZbirniteFakturi()
        Dim Hrana As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgPregZbDokr)(Poraki, SqlStandIn.Meni("a-pregl-zbdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtTipDok", "955")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2028, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2028, 3, 31)
                Stikliraj(p, "chPecKomDokHrana", True)
                Stikliraj(p, "btnPreview", True)
                Klikni(p, "cmdPrikazi")
                Hrana = VoPregled("Sifra_Art", "Kolic", "Tezina")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_KomercDokZaHrana @Sifra_OE=95, @Sifra_Dok=955, @Broj_Dok=9501", Sql.Log())
        Assert.Equal({"950003 12 12", "950001 10 4"}, Hrana)
    End Sub

    ''' <summary>
    ''' a-ispfakt to the draft printer (type 954 prints as a draft) with Konfig FraPodr A: the delivery
    ''' note 95/954/9504 lists its items by the articles' names, Artikl 95 before Meso 95.
    ''' </summary>
    <Fact>
    Public Sub DraftFakturaPoImeNaArtiklot()
        Dim Datoteka As String = IO.Path.GetTempFileName()
        Dim Pred As Integer = Neuspesni()
        Konfig("fra_podr", "A")
        Environment.SetEnvironmentVariable("PRNDRAFT_FILE", Datoteka)
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Stikliraj(p, "btnPrint", True)
                    Faktura(p, "954", "9504")
                End Sub)
        Finally
            Environment.SetEnvironmentVariable("PRNDRAFT_FILE", Nothing)
            Konfig("fra_podr", Nothing)
        End Try
        Dim Tekst As String = IO.File.ReadAllText(Datoteka)
        IO.File.Delete(Datoteka)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_StavkiPoDokPoIme @Sifra_OE=95, @Sifra_Dok=954, @Broj_Dok=9504", Sql.Log())
        Assert.InRange(Tekst.IndexOf("Artikl 95"), 0, Tekst.IndexOf("Meso 95"))
    End Sub

    ''' <summary>Runs SQL as the operator (a row of a master table set as its maintenance screen would).</summary>
    Private Sub Izvrsi(ByVal Naredba As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            Using k As New SqlClient.SqlCommand(Naredba, v)
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' a-kalk for unit 95 while it keeps expiry control (OrgEd DaliRokKontr D, set as a-orged would and
    ''' set back): "Identif kart" prints the receipt 95/20/9505's identification cards, one per control
    ''' series.
    ''' </summary>
    <Fact>
    Public Sub IdentifikacioniKarticiNaPriemnica()
        Dim Karticki As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Izvrsi("UPDATE OrgEd SET DaliRokKontr = 'D' WHERE Sifra_OE = 95")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-kalk"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "95")
                    Vnesi(p, "txtSifraDok", "20")
                    Vnesi(p, "txtBrDok", "9505")
                    Stikliraj(p, "chIdentifKart", True)
                    Klikni(p, "cmdPrikazi")
                    Karticki = VoPregled("Sifra_Art", "Kolic", "KontrSer")
                End Sub)
        Finally
            Izvrsi("UPDATE OrgEd SET DaliRokKontr = NULL WHERE Sifra_OE = 95")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"950001 6.0000 K-9505-A", "950001 4.0000 K-9505-B"}, Karticki)
    End Sub

    ''' <summary>
    ''' a-pec_dev_fra "Pak lista": the foreign-currency invoice 95/110/9501's packing list, each item with
    ''' its lot and net weight; a-pec_devprofakt without values, with Konfig DevNar_Dekl D: the order
    ''' 95/60/9501 with its article's declaration for this buyer.
    ''' </summary>
    <Fact>
    Public Sub DeviznaPakListaIDeklaracii()
        Dim Pak As String() = Nothing, Dekl As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgDevFra)(Poraki, SqlStandIn.Meni("a-pec_dev_fra"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtSifraDok", "110")
                Vnesi(p, "txtBrDok", "9501")
                Stikliraj(p, "optPakL", True)
                Klikni(p, "cmdPrikazi")
                Pak = VoPregled("Sifra_Art", "LotBr", "Kolic", "Neto")
            End Sub)
        Konfig("DevNar_Dekl", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgDevFra)(Poraki, SqlStandIn.Meni("a-pec_devprofakt"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "95")
                    Vnesi(p, "txtSifraNar", "60")
                    Vnesi(p, "txtBrDok", "9501")
                    Stikliraj(p, "chPrikVredn", False)
                    Klikni(p, "cmdPrikazi")
                    Dekl = VoPregled("Sifra_Art", "Ozn", "DeklTekst")
                End Sub)
        Finally
            Konfig("DevNar_Dekl", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"950001 L-9501 20.0000 8", "950003 L-9502 5.0000 5"}, Pak)
        Assert.Equal({"950003 D95 Svinsko meso, sveze"}, Dekl)
    End Sub

    ''' <summary>Presses Prikazi with "Ekran" (grid) or "Preview" (viewer) chosen.</summary>
    Private Shared Sub Prikazi(ByVal p As Form, ByVal VoTabela As Boolean)
        Stikliraj(p, If(VoTabela, "btnEkran", "btnPreview"), True)
        Klikni(p, "cmdPrikazi")
    End Sub

    ''' <summary>The grid's rows ("Ekran"), total rows left out: the given columns joined; the window is closed.</summary>
    Private Shared Function VoTabela(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    Private Shared Sub Datum(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As Date)
        CType(SqlStandIn.Kontrola(p, Ime), DateTimePicker).Value = Vrednost
    End Sub

    ''' <summary>
    ''' a-promart with Konfig priknabcizl D ("Po nabceni" then shows, ticked): 950001's turnover in unit
    ''' 95 in March 2028 valued at the items' purchase price 40 with its 18 % tax, in the grid.
    ''' </summary>
    <Fact>
    Public Sub PrometNaArtikliPoNabavniCeni()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("priknabcizl", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgPromArt)(Poraki, SqlStandIn.Meni("a-promart"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "95")
                    Datum(p, "txtOd", New Date(2028, 3, 1))
                    Datum(p, "txtDo", New Date(2028, 3, 31))
                    Vnesi(p, "txtArtOd", "950001")
                    Vnesi(p, "txtArtDo", "950001")
                    Stikliraj(p, "chVred", True)
                    Prikazi(p, True)
                    Redici = VoTabela("Sifra_Art", "Vlez", "Izlez", "Vr_Vlez", "Vr_Izlez")
                End Sub)
        Finally
            Konfig("priknabcizl", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_stavr_prom_art_n_nab @Sifra_OE=95", Sql.Log())
        Assert.Equal({"950001 10 30 472 1416"}, Redici)
    End Sub

    ''' <summary>
    ''' a-det_preg_matdok "Samosubrep" with Konfig konto_vo_kata D: unit 95's documents also summed by the
    ''' articles' accounts (6600: 950001 and its crates).
    ''' </summary>
    <Fact>
    Public Sub DetalnaAnalizaPoKonta()
        Dim Konta As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("konto_vo_kata", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgDetalenMatDok)(Poraki, SqlStandIn.Meni("a-det_preg_matdok"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "95")
                    Stikliraj(p, "chSite", True)
                    Stikliraj(p, "chSamoSubRep", True)
                    Prikazi(p, False)
                    Konta = VoPregled("Kto", "POsn", "Kolic", "Iznos")
                End Sub)
        Finally
            Konfig("konto_vo_kata", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_Anal_MatDok_PoKonta ", Sql.Log())
        Assert.Contains("6600 18 10 400", Konta)
    End Sub

    ''' <summary>
    ''' a-trg_kniga for unit 95 (opened 2028-01-01, March 2028) with Konfig drzava BH, then CG: the book in
    ''' each country's form lists the receipt 95/20/9505 and the invoice 95/10/9501 with their values.
    ''' </summary>
    <Fact>
    Public Sub TrgovskaKnigaBHICG()
        Dim Knigi As New List(Of String())
        Dim Pred As Integer = Neuspesni()
        Try
            For Each Drzava As String In {"BH", "CG"}
                Konfig("drzava", Drzava)
                Sql.VoEkran(Of WTrgP.PodgIzvTrgKniga)(Poraki, SqlStandIn.Meni("a-trg_kniga"),
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "95")
                        Datum(p, "txtOtv", New Date(2028, 1, 1))
                        Datum(p, "txtPoc", New Date(2028, 3, 1))
                        Datum(p, "txtKraj", New Date(2028, 3, 31))
                        Prikazi(p, False)
                        Knigi.Add(VoPregled("Sifra_Dok", "Broj_Dok", "Zadolzuvanje", "Razdolzuvanje"))
                    End Sub)
            Next
        Finally
            Konfig("drzava", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_KnigaTrg_BH ", Sql.Log())
        Assert.Contains("EXEC sp_KnigaTrg_CG ", Sql.Log())
        Assert.Contains("20 9505 472 0", Knigi(0))
        Assert.Contains("10 9501 0 2383.6", Knigi(0))
        Assert.Equal(Knigi(0), Knigi(1))
    End Sub

End Class
