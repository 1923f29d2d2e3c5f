Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production norms, milk purchase and packaging records against the SQL Server
''' stand-in (seed/98d-normativi.sql): purchase price lists of milk, shifts, and the reports that
''' compute from stored data.
''' </summary>
<Collection("WTrgP")>
Public Class NormativiTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Sets a date field as a user does: it takes the focus, gets the date, and is left.</summary>
    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>The rows of an item grid as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Types one grid row cell by cell as a user does, then moves back to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>Clicks a button as a user does: the button takes the focus first.</summary>
    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(Ekran, Ime), Button)
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>The rows of the report grid that a report button opened ("col1|col2|..." where Kluc is not empty); the window is closed.</summary>
    Private Shared Function Tabela(ByVal Kluc As String, ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rez = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Not IsDBNull(r(Kluc))).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    <Fact>
    Public Sub SmenaSeZacuvuvaIPovtornoOtvora()
        Dim Predlog As String = "", Ime As String = ""
        Sql.VoEkran(Of WTrgP.MaskSmeni)(Poraki, SqlStandIn.Meni("a-smeni"),
            Sub(m)
                ' Shifts 1 and 2 are seeded: the screen proposes 3. Without a name: the program's message.
                Predlog = SqlStandIn.Kontrola(m, "txtSifra_Smeni").Text
                Vnesi(m, "txtSifra_Smeni", "3")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtIme_Smeni", "Nokna smena")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Smeni", "3")
                Ime = SqlStandIn.Kontrola(m, "txtIme_Smeni").Text
            End Sub)
        Assert.Equal("3", Predlog)
        Assert.Contains("Nevnespole", Assert.Single(Poraki))
        Assert.Equal("Nokna smena", Ime)
        Assert.Contains("EXEC SP_ZacuvajSmeni @Sifra_Smena='3', @Ime_Smena='Nokna smena'", Sql.Log())
    End Sub
    <Fact>
    Public Sub CenovnikZaOtkupSeZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Polinja As String() = {"txtMaslenost", "txtCena", "txtProteini", "txtCena2"}
        Dim Koloni As String() = {"maslenost", "cena", "proteini", "cena2"}
        Sql.VoEkran(Of WTrgP.MaskCenovnikOtkup)(Poraki, SqlStandIn.Meni("a-cenovnikotkup"),
            Sub(m)
                ' A new list of raw milk 004001 from 15.01.2027: fat 3.6 at 31, 4.2 at 35 with protein 3.2 at 2.5.
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 15))
                Vnesi(m, "txtSifra_Art", "004001")
                Pred = Redovi(m, "lstCenOtkup", Koloni)
                VnesiRed(m, "lstCenOtkup", 1, Koloni, Polinja, {"3.6", "31", "0", "0"})
                VnesiRed(m, "lstCenOtkup", 2, Koloni, Polinja, {"4.2", "35", "3.2", "2.5"})
                Klikni(m, "cmdPotv")
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 15))
                Vnesi(m, "txtSifra_Art", "004001")
                Posle = Redovi(m, "lstCenOtkup", Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Pred)
        Assert.Equal({"3.6000|31.0000|0.0000|0.0000", "4.2000|35.0000|3.2000|2.5000"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajCenovnikOtkup @Sifra_Art='004001', @Vazi_Od='2027-01-15 00:00:00.000', @Vrednost1=4.2, @Cena2=2.5, @Vrednost2=3.2, @Cena=35", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaCenovnikZaOtkupNaDatum()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgCenovnikOtkup)(Poraki, SqlStandIn.Meni("a-preglcenovnikotkup"),
            Sub(p)
                ' On 20.12.2026 the list of 01.12.2026 is in force for raw milk 004001.
                CType(SqlStandIn.Kontrola(p, "txtVazi_Od"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 20)
                Vnesi(p, "txtSifra_Art", "004001")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "Vrednost1", "Cena", "Vrednost2", "Cena2")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"004001|3.5000|30.0000|3.0000|2.0000", "004001|4.0000|33.0000|0.0000|0.0000"}, Redovi)
        Assert.Contains("EXEC sp_PreglCenovnikOtkup @Vazi_Od='2026-12-20 00:00:00.000', @Sifra_Art='004001'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaMerenjaNaMaslenost()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOtkup)(Poraki, SqlStandIn.Meni("a-pregl-merenja_za_art"),
            Sub(p)
                ' Supplier 000980 in October 2024: the fat and protein of its two measurements.
                Vnesi(p, "txtSifra_Kup", "000980")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Kup", "ImeKup", "Sifra_Art", "Vrednost", "Proteini")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Kooperant Petrov|004001|3.9000|3.3000", "Kooperant Petrov|004001|4.1000|3.4000"}, Redovi)
        Assert.Contains("EXEC sp_PreglMaslenost @Sifra_Kup='000980'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaOtkupNaMleko()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOtkup)(Poraki, SqlStandIn.Meni("a-pregmlek"),
            Sub(p)
                ' Supplier 000980 in October 2024: its two intake receipts with the fat measured that day.
                Vnesi(p, "txtSifra_Kup", "000980")
                Vnesi(p, "txtSifra_KupDo", "000980")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Kup", "Broj_dok", "Kolic", "Mast", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|120.0000|3.9000|31.0000|3720", "2|80.0000|4.1000|31.0000|2480"}, Redovi)
        Assert.Contains("EXEC sp_DajDokZaDokrVoDetalni @Sifra_Kup_Od='000980', @Sifra_Kup_Do='000980'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PresmetkaNaOtkupotPoZbirnaBeleska()
        Dim Redovi As String() = Nothing, PredBroj As Integer = -1
        Sql.VoEkran(Of WTrgP.PodgPecDok3Param)(Poraki, SqlStandIn.Meni("a-pec_presm_otkup"),
            Sub(p)
                ' Type 2, note 1, without the unit: the program's message, no report.
                Vnesi(p, "txtTipDok", "2")
                Vnesi(p, "txtBrDokOd", "1")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                PredBroj = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Count()
                ' The purchase unit 983: the two intake receipts the note was made of.
                Vnesi(p, "txtOrgEd", "983")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Kup", "Broj_dok", "Kolic", "Mast", "Iznos", "Nadomestok", "ZaIsplata")
            End Sub)
        Assert.Equal(0, PredBroj)
        Assert.Single(Poraki)
        Assert.Equal({"1|120.0000|3.9000|3720|186|3906", "2|80.0000|4.1000|2480|124|2604"}, Redovi)
        Assert.Contains("EXEC sp_PresmOtkup @Sifra_OE=983, @Sifra_Dok=2, @Broj_Dok=1", Sql.Log())
    End Sub
    <Fact>
    Public Sub OtkupnaBeleskaNaDobavuvacot()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOtkBeleska)(Poraki, SqlStandIn.Meni("a-otkbeleska"),
            Sub(p)
                ' Unit 301 and type 2 are proposed: the purchase unit 983, type 2; supplier 000980,
                ' 13.10 to 31.10.2024.
                Vnesi(p, "txtOrgEd", "983")
                Vnesi(p, "txtSifra_Kup", "000980")
                Vnesi(p, "txtSifra_KupDo", "000980")
                CType(SqlStandIn.Kontrola(p, "txtDatDokOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDatDokDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' Without the article: the program's message, no report; then raw milk 004001.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtSifra_Art", "004001")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Kup", "Broj_dok", "Kolic", "Mast", "Cena", "Iznos", "Nadomestok", "ZaIsplata")
            End Sub)
        Assert.Contains("Vnesete ARTIKAL!", Assert.Single(Poraki))
        Assert.Equal({"1|200.0000|4.1|31.0000|6200|310|6510"}, Redovi)
        Assert.Contains("EXEC sp_PreglOtkBeleska @Sifra_Oe=983, @Sifra_Dok=2, @Sifra_KupOd='000980'", Sql.Log())
    End Sub
    <Fact>
    Public Sub NormativVoGrupaOrgEdSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing, ZaKolku As String = ""
        Dim Polinja As String() = {"txtSifSur", "txtKolicina", "txtReden"}
        Sql.VoEkran(Of WTrgP.MaskGSostav)(Poraki, SqlStandIn.Meni("a-gsostav"),
            Sub(m)
                ' PL does not sell by norms: the program's message, the field is cleared; then the cafes KAF980.
                Vnesi(m, "txtSifGrOrg", "PL")
                Vnesi(m, "txtSifGrOrg", "KAF980")
                ' Juice 002001 for 10: 0.5 sugar 001002.
                Vnesi(m, "txtSifArt", "002001")
                Vnesi(m, "txtZa_Kolku", "10")
                VnesiRed(m, "lstGSostav", 1, {"sur", "kol", "rbr"}, Polinja, {"001002", "0.5", "1"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifGrOrg", "KAF980")
                Vnesi(m, "txtSifArt", "002001")
                ZaKolku = SqlStandIn.Kontrola(m, "txtZa_Kolku").Text
                Posle = Redovi(m, "lstGSostav", "sur", "imesur", "kol", "rbr")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal("10.0000", ZaKolku)
        Assert.Equal({"001002|Secer kristal 1kg|0.5000|1"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajGSostav @Sif_GrOrg='KAF980', @Sifra_Art='002001', @Sifra_sur='001002', @Reden=1, @Kolicina=0.5, @Za_Kolku=10", Sql.Log())
    End Sub
    <Fact>
    Public Sub MagaciniNaSuroviniZaOrgEdSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        Dim Polinja As String() = {"txtSifOESur", "txtReden"}
        Sql.VoEkran(Of WTrgP.MaskGotSurOrg)(Poraki, SqlStandIn.Meni("a-gotovsurovorg"),
            Sub(m)
                ' The cafe 980 takes its materials from the bar store 981 (stored), then from unit 1.
                Vnesi(m, "txtSifOEGot", "980")
                VnesiRed(m, "lstGotSurOrg", 1, {"sur", "rbr"}, Polinja, {"981", "1"})
                ' Unit 1 with the same order 1: the program's message, nothing saved; then order 2.
                VnesiRed(m, "lstGotSurOrg", 2, {"sur", "rbr"}, Polinja, {"1", "1"})
                Klikni(m, "cmdPotv")
                VnesiRed(m, "lstGotSurOrg", 2, {"sur", "rbr"}, Polinja, {"1", "2"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifOEGot", "980")
                Posle = Redovi(m, "lstGotSurOrg", "sur", "imesur", "rbr")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"981|Sank magacin|1", "1|Centrala|2"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajGotSurOrg @Sifra_OE_Got='980', @Sifra_OE_Sur='1', @Reden=2", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaNormativiPoGrupaOrgEd()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrSostav)(Poraki, SqlStandIn.Meni("a-pregl_norm_gorged"),
            Sub(p)
                ' The cafes KAF980 with prices but without the unit of the prices: the program's message.
                Vnesi(p, "txtGOrgEd", "KAF980")
                CType(SqlStandIn.Kontrola(p, "chPrikCeni"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' Without prices: the pogaca 009803's norm.
                CType(SqlStandIn.Kontrola(p, "chPrikCeni"), CheckBox).Checked = False
                Vnesi(p, "txtArtOd", "009803")
                Vnesi(p, "txtArtDo", "009803")
                Vnesi(p, "txtGOrgEd", "KAF980")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Sur", "Sif_GrOrg", "Sifra_Art", "Za_Kolku", "Sifra_Sur", "ImeSur", "Kolicina")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"KAF980|009803|1.0000|009804|Brasno T-500|0.4000", "KAF980|009803|1.0000|009805|Kvasec|0.0200"}, Redovi)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_PregledGSostav") AndAlso l.Contains("@Sifra_Art_Od='009803'") AndAlso l.Contains("@Sif_GrOrg='KAF980'")))
    End Sub
    <Fact>
    Public Sub ArtikliBezNormativVoGrupata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgArtGrOrg)(Poraki, SqlStandIn.Meni("a-art_beznorm"),
            Sub(p)
                ' Without the group: the program's message, no report; then the cafes KAF980.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtGOrgEd", "KAF980")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "ImeArt")
            End Sub)
        Assert.Single(Poraki)
        ' The pogaca has its norm; the espresso, sold there too, has none.
        Assert.Equal({"009801|Espreso"}, Redovi)
        Assert.Contains("EXEC sp_Art_GrupaOrgCen_BezNorm @Gr_Org='KAF980'", Sql.Log())
    End Sub
    <Fact>
    Public Sub NerasknizeniStavkiNaKafeanata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgNeraskStavki)(Poraki, SqlStandIn.Meni("a-nerask_stavki"),
            Sub(p)
                ' The cafe 980 in October 2024: of its invoice only the espresso has no norm.
                Vnesi(p, "txtOrgEd", "980")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Broj_Dok", "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"980|009801|20.0000|1200"}, Redovi)
        Assert.Contains("EXEC sp_NerasknizeniStavki @Sifra_OE=980", Sql.Log())
    End Sub
    <Fact>
    Public Sub KontrolaNaArtikliteNaKafeanata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAktivnosti)(Poraki, SqlStandIn.Meni("a-kontr_art_kaf"),
            Sub(p)
                ' Priced articles without a norm; without the unit (unit 1 is proposed): the program's
                ' message, then the cafe 980.
                CType(SqlStandIn.Kontrola(p, "lstPrikazi"), CheckedListBox).SetItemChecked(0, True)
                Vnesi(p, "txtOrgEd", "")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtOrgEd", "980")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "KojaAnom", "Sif_GrOrg", "Sifra_Art", "ImeArt")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"1|KAF980|009801|Espreso"}, Redovi)
        Assert.Contains("EXEC sp_Izv_Art_Anomalii @Sifra_Oe=980, @KoiAnom='1'", Sql.Log())
    End Sub
    ''' <summary>Runs the packaging record of a menu code for the cafe 980 over 13.10 to 31.10.2024 in the grid.</summary>
    Private Function EvidencijaPakuvanje(ByVal Kod As String, ByVal Kluc As String, ByVal ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalKatSpecPakuv)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrgEd", "980")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela(Kluc, Koloni)
            End Sub)
        Return Redovi
    End Function
    <Fact>
    Public Sub MesecnaEvidencijaNaPakuvanjeto()
        ' The cafe's 20 espressos went out in paper cups of 0.01 kg: 0.2 kg of carton.
        Dim Redovi As String() = EvidencijaPakuvanje("a-mes_evid_pak", "Sifra_Art", "Broj_Dok", "Sifra_Art", "Kolic", "ImeTipMat", "Opis_Komp", "VkTezina")
        Assert.Empty(Poraki)
        Assert.Equal({"980|009801|20.0000|Karton|Casa hartiena|0.2"}, Redovi)
        Assert.Contains("EXEC sp_Anal_KatSpec @Sifra_Za='3'", Sql.Log())
    End Sub
    <Fact>
    Public Sub GodisnaEvidencijaNaPakuvanjeto()
        Dim Redovi As String() = EvidencijaPakuvanje("a-god_evid_pak", "Sifra_TipMat", "Mesec", "ImeTipMat", "VkTezina")
        Assert.Empty(Poraki)
        Assert.Equal({"10|Karton|0.2"}, Redovi)
        Assert.Contains("EXEC sp_Anal_KatSpec_Zb @Sifra_Za='3'", Sql.Log())
    End Sub
    ' The partner 920002's two objects are offered again when its code is cleared and typed anew.
    <Fact>
    Public Sub ObjektiteNaKomintentotPoBrisenjeNaSifrata()
        Dim Objekti As Integer = -1
        Sql.VoEkran(Of WTrgP.PodgAnalKatSpecPakuv)(Poraki, SqlStandIn.Meni("a-mes_evid_pak"),
            Sub(p)
                Vnesi(p, "txtKomint", "920002")
                Vnesi(p, "txtKomint", "")
                Vnesi(p, "txtKomint", "920002")
                Objekti = CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox).Items.Count
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(2, Objekti)
    End Sub
    ''' <summary>Fills the production screen for the bakery 982 (types 50 / 60), October 2024, grid.</summary>
    Private Shared Sub PekaraOktomvri(ByVal p As Form)
        Vnesi(p, "txtOrgEd", "982")
        Vnesi(p, "txtTipDokTros", "50")
        Vnesi(p, "txtTipDok", "60")
        Vnesi(p, "txtTDPvo2", "")
        CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
        CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
        CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
    End Sub
    <Fact>
    Public Sub ProizvodstvoPoRabotenNalog()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPvoPoRabNal)(Poraki, SqlStandIn.Meni("a-pvopo_rabnal"),
            Sub(p)
                ' Without the production unit: the program's message, no report; then unit 982.
                PekaraOktomvri(p)
                Vnesi(p, "txtOrgEdPvo", "")
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtOrgEdPvo", "982")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Broj_RabN", "Tip_RabStav", "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Single(Poraki)
        ' Work order 982/1: 100 pogacas made of 42 flour and 2 yeast.
        Assert.Equal({"1|P|009803|100.0000|2000", "1|T|009804|42.0000|1617", "1|T|009805|2.0000|90"}, Redovi)
        Assert.Contains("EXEC sp_ProizvodstvoPoRabNal @PrikOpisi=", Sql.Log())
    End Sub
    <Fact>
    Public Sub PotrosokPoNormativ()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPvoPoRabNal)(Poraki, SqlStandIn.Meni("a-potr_norm"),
            Sub(p)
                PekaraOktomvri(p)
                Vnesi(p, "txtOrgEdPvo", "982")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Sur", "Broj_RabN", "Proizvedeno", "Sifra_Sur", "PoNormativ", "Potroseno", "Razlika")
            End Sub)
        Assert.Empty(Poraki)
        ' 100 pogacas by the bill of material: 40 flour due and 42 used, 2 yeast due and used.
        Assert.Equal({"1|100|009804|40|42|2", "1|100|009805|2|2|0"}, Redovi)
        Assert.Contains("EXEC sp_PotrosokPoNormativ @Sifra_OE_Tros=982, @Sifra_OE_Pvo=982, @Sifra_Dok_Tros='50', @Sifra_Dok_Pvo='60'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KaloPoRabotenNalog()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKaloRazl)(Poraki, SqlStandIn.Meni("a-kalo_razl"),
            Sub(p)
                ' The bakery 982's orders opened in October 2024.
                Vnesi(p, "txtOrgEd", "982")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Broj_RabN", "Sifra_Art", "Planirano", "Proizvedeno", "Kalo", "ProcKalo")
            End Sub)
        Assert.Empty(Poraki)
        ' Order 982/1 planned 105 pogacas and made 100.
        Assert.Equal({"1|009803|105|100|5|4.76"}, Redovi)
        Assert.Contains("EXEC sp_RabNalozi_Kalo @Sifra_OE=982, @Datum_Od='2024-10-13 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub OtstapuvanjeNaCenitePoRabotenNalog()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKaloRazl)(Poraki, SqlStandIn.Meni("a-ceni_otst"),
            Sub(p)
                ' The bakery 982's orders closed in October 2024.
                Vnesi(p, "txtOrgEd", "982")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Broj_RabN", "Sifra_Art", "Kolic", "Cena", "CenaPresm", "Razlika")
            End Sub)
        Assert.Empty(Poraki)
        ' 100 pogacas taken in at 20; their materials cost 1617 + 90 = 1707, 17.07 apiece.
        Assert.Equal({"1|009803|100|20|17.07|2.93"}, Redovi)
        Assert.Contains("EXEC sp_RabNal_Ceni @Sifra_OE=982, @Datum_Zatv_Od='2024-10-13 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaSemaNaFiksniTrosoci()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregAnal)(Poraki, SqlStandIn.Meni("a-pregl_sema_fixtros"),
            Sub(p)
                Vnesi(p, "txtFixTros", "98")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "ImeArt", "Cena")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"008001|Struja vo proizvodstvo|0.3000", "008002|Rabota na pecka|0.2000"}, Redovi)
        Assert.Contains("EXEC sp_PodigniProizvTrosFix @Proiz_Sema=98", Sql.Log())
    End Sub
    <Fact>
    Public Sub FiksniTrosociNaProizvodstvotoPoSema()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrSostav)(Poraki, SqlStandIn.Meni("a-pregl_fixtros"),
            Sub(p)
                ' The bakery 982 in October 2024; without the scheme: the program's message, then scheme 98.
                Vnesi(p, "txtOrgEd", "982")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtFixTros", "98")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Tros", "Broj_dok", "Sifra_Art", "Kolic", "Sifra_Tros", "IznosTros")
            End Sub)
        Assert.Single(Poraki)
        ' The 100 pogacas of receipt 982/60/1: 30 of electricity and 20 of oven work.
        Assert.Equal({"1|009803|100.0000|008001|30", "1|009803|100.0000|008002|20"}, Redovi)
        Assert.Contains("EXEC sp_IzvZaFiksniTrosoci @Sifra_Oe=982", Sql.Log())
    End Sub
    <Fact>
    Public Sub TrebovanjePoPlanNaProizvodstvo()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRandGR)(Poraki, SqlStandIn.Meni("a-pec_treb_GR"),
            Sub(p)
                ' Plant GRADSK, plan type 1, without the plan's number: the program's message; then plan 980.
                Vnesi(p, "txtGOrgEd", "GRADSK")
                Vnesi(p, "txtTipNar", "1")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtBrPlan", "980")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "ImeArt", "Kolic")
            End Sub)
        Assert.Single(Poraki)
        ' 200 loaves by recipe R1 (60 flour and 2 sugar for 100).
        Assert.Equal({"001001|Brasno T-400 1kg|120", "001002|Secer kristal 1kg|4"}, Redovi)
        Assert.Contains("EXEC sp_TrebuvPoPlanPro @Sif_GrOrg='GRADSK', @Datum_Od=NULL, @Datum_Do=NULL, @Broj_Plan='980', @Sifra_Nar=1", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaRecepturi()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSostavGR)(Poraki, SqlStandIn.Meni("a-preg_sost_GR"),
            Sub(p)
                ' Bread 003001's recipe R1 (of 1.12.2026; the period starts on 1.1 of this year unless
                ' typed) valued at the last purchase price, without the unit: the program's message;
                ' then unit 1.
                Vnesi(p, "txtArt", "003001")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                Vnesi(p, "txtKontrSer", "R1")
                CType(SqlStandIn.Kontrola(p, "optPoslNab"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtSifOE", "1")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Sur", "KontrSer", "Za_Kolku", "Sifra_Sur", "Ima_Kolic")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"R1|100.0000|001001|60.000000", "R1|100.0000|001002|2.000000"}, Redovi)
        Assert.Contains("EXEC sp_PreglSostavGR @Sifra_Art='003001'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KontrolaNaIsporacanotoMeso()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMeso)(Poraki, SqlStandIn.Meni("a-kontr-meso"),
            Sub(p)
                ' Neither the distribution (DISTM is proposed) nor a unit: the program's message; then DISTM.
                Vnesi(p, "txtDist", "")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtDist", "DISTM")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "Alt_Kolic", "Kolic", "ProcOdVlez")
            End Sub)
        Assert.Single(Poraki)
        ' The slaughterhouse 503 took in 1000 kg of live pigs and delivered 20 half carcasses of 780 kg.
        Assert.Equal({"005002|20|780|78"}, Redovi)
        Assert.Contains("EXEC sp_Randeman_Meso_KontrIzv @Koi_OE_Distrib='DISTM'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KarticaNaArtiklVoParcinjaIKilogrami()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMeso)(Poraki, SqlStandIn.Meni("a-kartart_altkol"),
            Sub(p)
                ' The plant DISTM (MESOBR is proposed, which the seed does not hold) from 13.11.2025,
                ' without the article: the program's message; then the live pig 005001.
                Vnesi(p, "txtGOrgEd", "DISTM")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtArtOd", "005001")
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Sifra_dok", "Broj_dok", "ImeKup", "VlBr", "VlKgr", "SaldoBr", "SaldoKgr")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"16|1|Dobavuvac|10|1000|10|1000"}, Redovi)
        Assert.Contains("EXEC sp_KartArt_Meso @Sifra_Art='005001', @Koi_OE='DISTM', @Sifra_Oe=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub KontrolenPregledNaProdazbataPoBoiIGolemini()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgEvidF)(Poraki, SqlStandIn.Meni("a-kontr_pregl_prom"),
            Sub(p)
                ' The shop 984 in October 2024: the bill's item without colour and size.
                Vnesi(p, "txtOrgEd", "984")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Redovi = Tabela("Sifra_Art", "Broj_dok", "RBr", "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|2|006001|2.0000|600"}, Redovi)
        Assert.Contains("EXEC sp_Prodazba_KontrolenPregled @Sifra_OE=984, @Koi_OE=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub CeniVoGrupaOrgEdSeZacuvuvaatIPovtornoOtvoraat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCenGrOrg1)(Poraki, SqlStandIn.Meni("a-cengrorg1"),
            Sub(m)
                ' PL keeps no one price list: the program's message, the field is cleared; then the cafes KAF980.
                Vnesi(m, "txtSifGrOrg", "PL")
                Vnesi(m, "txtSifGrOrg", "KAF980")
                Pred = Redovi(m, "lstCenGrOrg", "art", "cena")
                ' The espresso 009801 goes from 60 to 65.
                VnesiRed(m, "lstCenGrOrg", 1, {"art", "cena"}, {"txtSifArt", "txtCena"}, {"009801", "65"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifGrOrg", "KAF980")
                Posle = Redovi(m, "lstCenGrOrg", "art", "imeart", "cena")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"009801|60.0000", "009803|40.0000"}, Pred)
        Assert.Equal({"009801|Espreso|65.0000", "009803|Pogaca|40.0000"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajCenGrOrg @Sif_GrOrg='KAF980', @Sifra_Art='009801', @Cena=65", Sql.Log())
    End Sub
    <Fact>
    Public Sub RasknizuvanjePoNormativ()
        Dim Tekst As String = "", Povtorno As String = ""
        Sql.VoEkran(Of WTrgP.obrRasknNorm)(Poraki, SqlStandIn.Meni("a-raskn-norm"),
            Sub(o)
                ' The cafe 980's bills of type 97 in October 2024: 980 holds the espresso, which has
                ' no norm (the program's note, nothing issued); 981's 5 pogacas become an issue of
                ' type 98 from the bar store 981: 2 flour and 0.1 yeast.
                Vnesi(o, "txtOrgEd", "980")
                Vnesi(o, "txtSifDok", "97")
                Vnesi(o, "txtBrDokOd", "980")
                Vnesi(o, "txtBrDokDo", "981")
                CType(SqlStandIn.Kontrola(o, "txtDatOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 13)
                CType(SqlStandIn.Kontrola(o, "txtDatDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 31)
                Klikni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                ' Once blocked, bill 981 is not broken down again.
                Klikni(o, "cmdObrabotka")
                Povtorno = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Contains("Za art. 009801 vo org.ed. 980 ne e def. kako se rasknizuva", Tekst)
        Assert.DoesNotContain("Vnesen", Povtorno)
        Dim Log As String = Sql.Log()
        Assert.Contains("@Sifra_oe=981, @Sifra_dok=98", Log)
        Assert.Contains("@VlIzl='I', @Sifra_art='009804', @Kolic=2, @DokCena=38.5000", Log)
        Assert.Contains("@VlIzl='I', @Sifra_art='009805', @Kolic=0.1, @DokCena=45.0000", Log)
        Assert.Single(Log.Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_ZacuvajBlokiranID")))
    End Sub
    <Fact>
    Public Sub RasknizuvanjePoNormativOdPrometot()
        Dim Tekst As String = ""
        Sql.VoEkran(Of WTrgP.ObrRaskNormOdPromet)(Poraki, SqlStandIn.Meni("a-raskn-norm-prom"),
            Sub(o)
                ' The cafe 980, issues of type 98; 30.09 to 17.10.2024 spans two months: the program's
                ' message; then 17.10.2024, whose bill 982 sold 3 pogacas: 1.2 flour and 0.06 yeast.
                Vnesi(o, "txtOrgEd", "980")
                For Each Pole As String In {"txtTDIzlPoz", "txtTDIzlNeg", "txtTDVlPoz", "txtTDVlNeg"}
                    Vnesi(o, Pole, "98")
                Next
                CType(SqlStandIn.Kontrola(o, "txtDatOd"), WTrgP.DatumTextBox).Value = New Date(2024, 9, 30)
                CType(SqlStandIn.Kontrola(o, "txtDatDo"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 17)
                Klikni(o, "cmdObrabotka")
                CType(SqlStandIn.Kontrola(o, "txtDatOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 17)
                Klikni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Single(Poraki)
        Assert.Contains("Vnesen dok.", Tekst)
        Dim Log As String = Sql.Log()
        Assert.Contains("@VlIzl='I', @Sifra_art='009804', @Kolic=1.2, @DokCena=38.5000", Log)
        Assert.Contains("@VlIzl='I', @Sifra_art='009805', @Kolic=0.06, @DokCena=45.0000", Log)
        Assert.Contains("EXEC sp_IzmeniKSPrometRKolic @Sifra_OE='980', @Datum='2024-10-17 00:00:00.000', @Sifra_ArtNemaRaskn=NULL", Log)
    End Sub
    ''' <summary>The rows a query gives on the stand-in, as "col1|col2|...", read as the program's login would.</summary>
    Private Function Procitaj(ByVal Upit As String) As String()
        Dim Rez As New List(Of String)
        Using Vrska As New System.Data.SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka")
            Vrska.Open()
            Using Citac = New System.Data.SqlClient.SqlCommand(Upit, Vrska).ExecuteReader()
                While Citac.Read()
                    Rez.Add(String.Join("|", Enumerable.Range(0, Citac.FieldCount).Select(Function(i) Convert.ToString(Citac(i)))))
                End While
            End Using
        End Using
        Return Rez.ToArray()
    End Function
    <Fact>
    Public Sub RasknizuvanjeNaKonsolidiranPromet()
        Dim Tekst As String = ""
        Sql.VoEkran(Of WTrgP.ObrRasknProm)(Poraki, SqlStandIn.Meni("a-raskn-promet"),
            Sub(o)
                ' The cafe 980 on 18.10.2024: bill 983's 4 pogacas become an issue from the bar store 981.
                Vnesi(o, "txtOrgEd", "980")
                CType(SqlStandIn.Kontrola(o, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 10, 18)
                Klikni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_RaskPromet @Za_Datum='2024-10-18 00:00:00.000', @Sifra_Oe='980', @Greska=NULL OUTPUT", Sql.Log())
        Assert.Equal({"981|98|009804|1.6000", "981|98|009805|0.0800"}, Procitaj("SELECT s.Sifra_OE, s.Sifra_Dok, s.Sifra_Art, s.Kolic FROM Stavr s " &
            "JOIN Dokr d ON d.DokrID = s.DokrID WHERE d.Identif_Br = 'raskn.prom' ORDER BY s.Sifra_Art"))
        Assert.NotEqual("", Tekst.Trim())
    End Sub
End Class
