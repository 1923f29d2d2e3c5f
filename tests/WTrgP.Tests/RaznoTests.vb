' These tests drive WTrgP menu screens through their own controls, save records against the shared
' SqlStandIn fixture, read them back and change them. Each test follows the same pattern. It opens
' a screen by menu code, types the key and the fields, and presses cmdPotv. It then types the key
' again so the screen reloads, and compares what the screen shows with what was typed. Vnesi and
' VnesiDatum move focus past a field so that its validation handlers run. VoMaska records every
' message window in Poraki, and most tests assert that Poraki stays empty. Redovi and StranaRedovi
' flatten a grid or a report page into pipe-joined strings, and several tests also search
' Sql.Log() for the stored procedure call the save produced.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Leftovers: the code tables of the Други мат.ознаки menu (a-drugimat), the travel costs
''' (a-trospatn, a-preg_doktros) and the customer cards' code lists and review (a-nivocenikartkor,
''' a-cenkartkor, a-preglkor_jalvarex), saved, found again and changed through the screens' own code
''' against the SQL stand-in (seed 96-razno.sql).
''' </summary>
<Collection("WTrgP")>
Public Class RaznoTests
    ''' <summary>
    ''' The fixture is shared by the whole collection. Its Log() is searched with Assert.Contains,
    ''' so a check proves only that the call text appears somewhere in that log.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this list starts empty in every test and
    ''' collects only that test's windows.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' xUnit passes in the collection's SqlStandIn fixture here.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Setting Text alone raises no validation. Focusing first and then moving to the next
        ' control makes the field lose focus, and that is what runs its Validating and Validated
        ' handlers.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        ' PerformClick runs the button's Click handlers as a real press would. The cast throws if
        ' the named control is not a Button.
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>Runs Rabota on the screen of the menu code; every window the program shows is written down in Poraki.</summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  ' MeniAkt opens the screen that belongs to the menu
                                                  ' code. The screen is closed after the work so that
                                                  ' it does not stay open for the next call.
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    ''' <summary>
    ''' A code typed with its fields (Name=value, joined by |) is saved, typed again to find its
    ''' stored values, its first field changed, saved and found again.
    ''' </summary>
    <Theory>
    <InlineData("a-nivo", "7", "txtIme=Veleprodazba|txtPrioritet=2|txtRok_Dosp=30")>
    <InlineData("a-tip_narac", "77", "txtIme=Naracka od kupuvac|txtVlIzl=I")>
    <InlineData("a-mark", "000007", "txtIme=Market Centar|txtImeBaza=wtrg_mc|txtBrVrab=12|txtMKvadr=300")>
    <InlineData("a-ambal", "009002", "txtIme=Paleta|txtSodrziArt=40.0000|txtPovratna=D")>
    <InlineData("a-gambal", "000092", "txtIme=Gajbi 92|txtSodrziAmb=12.0000")>
    <InlineData("a-divizii", "0077", "txtIme=Divizija Jug")>
    <InlineData("a-kurs_lista", "826", "txtImeVal=GBP|txtBankKod=GBP|txtZemja=GB|txtFaktor=1")>
    <InlineData("a-grupaweb", "007", "txtIme=Pijaloci")>
    <InlineData("a-crrkodovi", "000007", "txtIme=Zabraneto|txtTip=A|txtNivo=1")>
    <InlineData("a-nivocenikartkor", "7", "txtIme=Zlatni karticki")>
    <InlineData("a-cbroevi", "2009120000", "txtIme=Sokovi od portokal|txtStapka=15.00")>
    <InlineData("a-banki", "500", "txtIme=Stopanska banka|txtZiro=100000000050012|txtDBr=4030000000005")>
    <InlineData("a-granal", "12", "txtIme=Kupuvaci vo zemjata|txtSIme=Kup zemja")>
    <InlineData("a-prevoznik", "000007", "txtIme=Brz Prevoz|txtAdresa=Ilindenska 5|txtSMesto=Tetovo|txtTelefon=044 123 456")>
    <InlineData("a-prevoznik", "000008", "txtIme=Kombi 8|txtVozilo=Kombi|txtRegistracija=SK-808-AB")>
    Public Sub SifrarnikSeZacuvuvaINaogjaIMenuva(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String)
        ' The field list is split into name and value pairs. For example,
        ' "txtIme=Paleta|txtSodrziArt=40.0000" becomes {"txtIme","Paleta"} and
        ' {"txtSodrziArt","40.0000"}, so a value may contain neither "|" nor "=". The first pair
        ' is the field that is changed later.
        Dim Pola = Polinja.Split("|"c).Select(Function(p) p.Split("="c)).ToArray()
        Dim Procitani As String = Nothing, Izmeneto As String = Nothing
        VoMaska(Kod, Sub(m)
                         ' The key goes in first so that the screen has its code before the other
                         ' fields are typed.
                         Vnesi(m, "txtSifra", Sifra)
                         For Each p In Pola
                             Vnesi(m, p(0), p(1))
                         Next
                         Pritisni(m, "cmdPotv")
                         ' Typing the key again makes the screen reload the saved record, so the
                         ' fields now show stored values rather than the typed ones.
                         Vnesi(m, "txtSifra", Sifra)
                         ' The reloaded values are rebuilt in the same Name=value|... form and
                         ' compared exactly. This is why the inline data writes values as the
                         ' screen shows them, for example 40.0000.
                         Procitani = String.Join("|", Pola.Select(Function(p) p(0) & "=" & SqlStandIn.Kontrola(m, p(0)).Text))
                         ' This changes the first pair's field, which is txtIme in most rows and
                         ' txtImeVal for a-kurs_lista.
                         Vnesi(m, Pola(0)(0), "Izmeneto")
                         Pritisni(m, "cmdPotv")
                         Vnesi(m, "txtSifra", Sifra)
                         Izmeneto = SqlStandIn.Kontrola(m, Pola(0)(0)).Text
                     End Sub)
        ' An empty list means that no message window of any kind came up during save, reload or
        ' change.
        Assert.Empty(Poraki)
        Assert.Equal(Polinja, Procitani)
        Assert.Equal("Izmeneto", Izmeneto)
    End Sub

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        ' The date control's Value is set directly, so the typed date does not depend on how text
        ' is parsed. Moving on afterwards runs its validation.
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Rows are numbered from 1 to Items.Count, as Pole takes them, and the named columns are
        ' joined with "|". A blank row gives "||||", which Trim("|"c) turns into "", so the row is
        ' dropped.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub TrosociZaPatuvanjeSeZacuvuvaatIGiListaPregledot()
        ' a-trospatn: unit 1 from 1 to 15 November 2026, a fuel cost of 1500 on the 15th (the range's last
        ' day) at 120500 km, its date typed as the grid takes it (the culture's short date); saved, the same
        ' unit and range typed again shows it (the reloaded grid writes dates the same way).
        Dim Posle As String() = Nothing, Pregled As String() = Nothing
        ' The same three key fields are typed before the save and before the reload, so the reload
        ' asks for exactly the unit and range that were saved.
        Dim Kluc = Sub(m As Form)
                       VnesiDatum(m, "txtPocDat", New Date(2026, 11, 1))
                       VnesiDatum(m, "txtKrDat", New Date(2026, 11, 15))
                       Vnesi(m, "txtSifra_oe", "1")
                   End Sub
        VoMaska("a-trospatn", Sub(m)
                                  Kluc(m)
                                  ' The cells follow the column order that Redovi later reads:
                                  ' sifTros, opis, datum, iznos, krkm. The date uses the culture's
                                  ' short form, as the grid does.
                                  CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).DodajRedica({"1", "Gorivo Skopje-Bitola", New Date(2026, 11, 15).ToShortDateString(), "1500", "120500"})
                                  Pritisni(m, "cmdPotv")
                                  Kluc(m)
                                  Posle = Redovi(m, "lstStavki", "sifTros", "opis", "datum", "iznos", "krkm")
                              End Sub)
        Assert.Empty(Poraki)
        ' Amounts may come back as 1500.00 or 1500,00, depending on the culture's decimal
        ' separator. Both endings are stripped so that "1500" matches either way.
        Assert.Equal({"1|Gorivo Skopje-Bitola|" & New Date(2026, 11, 15).ToShortDateString() & "|1500|120500"}, Posle.Select(Function(r) r.Replace(".00", "").Replace(",00", "")).ToArray())
        ' The unit goes in quoted and the amount unquoted, exactly as the saved call text shows
        ' them.
        Assert.Contains("EXEC SP_ZacuvajTrosPatn @Sifra_Oe='1', @Iznos=1500", Sql.Log())
        ' a-preg_doktros lists the stored cost for unit 1 in November, with its total.
        Sql.VoEkran(Of WTrgP.PodgIzvNaplata)(Poraki, SqlStandIn.Meni("a-preg_doktros"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                VnesiDatum(p, "txtDatOd", New Date(2026, 11, 1))
                VnesiDatum(p, "txtDatDo", New Date(2026, 11, 30))
                ' Choosing btnEkran makes cmdPrikazi open an IzvPreglOpst window with a DataGrid,
                ' which is read below.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                ' If more than one IzvPreglOpst window is open, Last() takes the one most recently
                ' opened.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' The rows are read through the grid's CurrencyManager, so they are the
                ' DataRowViews the grid shows. Four columns are joined by spaces.
                Pregled = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Select(Function(r) String.Join(" ", {"Sifra_Oe", "Sif_Tros", "Opis", "Iznos"}.Select(Function(k) Convert.ToString(r(k)).Trim()))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The row, then the grid's group and grand total rows (grouped by date).
        Assert.Equal("1 1 Gorivo Skopje-Bitola 1500.00", Pregled.First())
        ' The total row has empty leading columns, so the join gives something like "   1500.00",
        ' and Trim leaves only the amount.
        Assert.Equal("1500.00", Pregled.Last().Trim())
    End Sub

    ''' <summary>The rows of the first page of the report window (the stand-in's report viewer), cells joined by |.</summary>
    Private Shared Function StranaRedovi() As String()
        ' The window is waited for for up to ten seconds, with pending messages pumped, because it
        ' may open only after queued events run.
        Dim Kraj As Date = Date.Now.AddSeconds(10)
        Do While Not Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any() AndAlso Date.Now < Kraj
            Application.DoEvents()
        Loop
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        ' The first page is shown before the cells are read from the single DataGridView inside
        ' the viewer.
        Viewer.ShowNthPage(1)
        Dim Grid As DataGridView = Viewer.Controls.OfType(Of DataGridView)().Single()
        ' Convert.ToString turns Nothing cells into "", so empty cells still keep their place
        ' between the pipes.
        Dim Rez = Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    <Fact>
    Public Sub PregledNaKlubKartickiGiListaImateliteNaKarticki()
        ' a-preglkor_jalvarex (Преглед на трошок по клиент): the seeded card holder of unit 1.
        Dim Rez As String() = {}
        Sql.VoEkran(Of WTrgP.PodgKorisnici)(Poraki, SqlStandIn.Meni("a-preglkor_jalvarex"),
            Sub(p)
                ' Choosing btnPreview makes the report open in a window that StranaRedovi can
                ' find.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Rez = StranaRedovi()
            End Sub)
        Assert.Empty(Poraki)
        ' This is a substring match, so it still passes if other columns come before or after
        ' these three.
        Assert.Contains(Rez, Function(r) r.Contains("00000001|Ana Petrova|Skopje"))
        Assert.Contains("EXEC sp_PreglKorJalvarexStand", Sql.Log())
    End Sub

    <Fact>
    Public Sub KategoriskaListaSeZacuvuvaIPovtornoSeOtvora()
        ' a-katlisti: list 5's grid cleared, group 001 with article 001001 its first row; saved, list 5 typed
        ' again shows the row with the stored names.
        Dim Posle As String() = Nothing
        VoMaska("a-katlisti", Sub(m)
                                  Vnesi(m, "txtBrojLista", "5")
                                  Dim Lista = CType(SqlStandIn.Kontrola(m, "lstKatListi"), WTrgP.NasLstEd)
                                  ' Any rows already loaded for list 5 are cleared, so the save
                                  ' holds only the one row added next.
                                  Lista.BrisiLista()
                                  Lista.DodajRedica({"001", "", "001001", "", "1"})
                                  Pritisni(m, "cmdPotv")
                                  Vnesi(m, "txtBrojLista", "5")
                                  Posle = Redovi(m, "lstKatListi", "sif1", "ime1", "sif2", "ime2", "rbr")
                              End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001|Prehrana|001001|Brasno T-400 1kg|1"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajKatAsortListi @Broj_ALista=5, @Sifra1='001', @Sifra2='001001', @Reden_broj=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZiroSmetkaNaKomintentSeZacuvuvaIMenuva()
        ' a-kbanki: client 000001's account no. 7 at bank 300 is saved, typed again, its account
        ' number changed and found again.
        Dim Procitani As String = Nothing, Izmeneto As String = Nothing
        ' The client and the account number together are the key. Bank, account number and IBAN
        ' are data fields.
        Dim Kluc = Sub(m As Form)
                       Vnesi(m, "txtSifKom", "000001")
                       Vnesi(m, "txtRbrBan", "7")
                   End Sub
        VoMaska("a-kbanki", Sub(m)
                                Kluc(m)
                                Vnesi(m, "txtSifBanka", "300")
                                Vnesi(m, "txtZiroSka", "300000000012345")
                                Vnesi(m, "txtIBAN", "MK07300000000012345")
                                Pritisni(m, "cmdPotv")
                                Kluc(m)
                                ' This reads the three data fields after the reload, so it
                                ' reflects what was saved.
                                Procitani = String.Join("|", {"txtSifBanka", "txtZiroSka", "txtIBAN"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                                Vnesi(m, "txtZiroSka", "300000000099999")
                                Pritisni(m, "cmdPotv")
                                Kluc(m)
                                Izmeneto = SqlStandIn.Kontrola(m, "txtZiroSka").Text
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("300|300000000012345|MK07300000000012345", Procitani)
        Assert.Equal("300000000099999", Izmeneto)
    End Sub

    <Fact>
    Public Sub GrupaNaOrgEdiniciSeZacuvuvaSoEdinicite()
        ' a-grorg: group GRTEST with unit 1 ticked is saved; typed again it shows its name and unit,
        ' renamed and found again.
        Dim Procitani As String = Nothing, Izmeneto As String = Nothing
        VoMaska("a-grorg", Sub(m)
                               Vnesi(m, "txtSifra", "GRTEST")
                               Vnesi(m, "txtIme", "Grupa test")
                               Dim Lista = CType(SqlStandIn.Kontrola(m, "lstOrgEd"), CheckedListBox)
                               Lista.Focus()
                               For i As Integer = 0 To Lista.Items.Count - 1
                                   ' Each item's getKod is called late-bound through CObj and
                                   ' trimmed, so a padded code still matches "1".
                                   If CStr(CObj(Lista.Items(i)).getKod).Trim() = "1" Then Lista.SetItemChecked(i, True)
                               Next
                               ' Moving on from the list runs its validation, so the ticks count
                               ' before the save.
                               m.SelectNextControl(Lista, True, True, True, True)
                               Pritisni(m, "cmdPotv")
                               Vnesi(m, "txtSifra", "GRTEST")
                               ' Lista is still the same control because the screen is not
                               ' reopened. Its checked items are the ones reloaded for GRTEST.
                               Procitani = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & String.Join(",", Lista.CheckedItems.Cast(Of Object)().Select(Function(o) CStr(o.getKod).Trim()))
                               Vnesi(m, "txtIme", "Izmeneto")
                               Pritisni(m, "cmdPotv")
                               Vnesi(m, "txtSifra", "GRTEST")
                               Izmeneto = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & String.Join(",", Lista.CheckedItems.Cast(Of Object)().Select(Function(o) CStr(o.getKod).Trim()))
                           End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Grupa test|1", Procitani)
        Assert.Equal("Izmeneto|1", Izmeneto)
        ' The log must show the ticked unit saved under this group's code.
        Assert.Contains("EXEC sp_ZacuvajSGrOrg @Sif_grorg='GRTEST', @Sifra_oe=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub PodgrupaZaWebSeZacuvuvaVoGrupa()
        ' a-podgrweb: subgroup 000007 in web group 001 is saved, typed again with its group, renamed
        ' and found again.
        Dim Procitani As String = Nothing, Izmeneto As String = Nothing
        VoMaska("a-podgrweb", Sub(m)
                                  Vnesi(m, "txtSifra", "000007")
                                  Vnesi(m, "txtIme", "Ovosje")
                                  Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(m, "lstSifGrWeb"), ComboBox)
                                  Lista.Focus()
                                  ' This selects the item whose trimmed Sifra is "001". First
                                  ' throws if no such item exists.
                                  Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(s) s.Sifra.Trim() = "001")
                                  m.SelectNextControl(Lista, True, True, True, True)
                                  Pritisni(m, "cmdPotv")
                                  Vnesi(m, "txtSifra", "000007")
                                  Procitani = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & Lista.Text
                                  Vnesi(m, "txtIme", "Izmeneto")
                                  Pritisni(m, "cmdPotv")
                                  Vnesi(m, "txtSifra", "000007")
                                  Izmeneto = SqlStandIn.Kontrola(m, "txtIme").Text
                              End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Ovosje|(001)  Hrana", Procitani)
        Assert.Equal("Izmeneto", Izmeneto)
    End Sub

    <Fact>
    Public Sub SifriNaArtikliKajKomintentotSeZacuvuvaat()
        ' a-komart_altsif: client 000001 calls article 001001 "BR-400", shown on invoices; saved, the
        ' client typed again shows the row with the article's name.
        Dim Posle As String() = Nothing
        VoMaska("a-komart_altsif", Sub(m)
                                       Vnesi(m, "txtKom", "000001")
                                       Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                                       Lista.BrisiLista()
                                       ' The cells are art, imeart, altsif and prik. imeart is
                                       ' left empty so that the reload fills in the article name.
                                       Lista.DodajRedica({"001001", "", "BR-400", "D"})
                                       Pritisni(m, "cmdPotv")
                                       Vnesi(m, "txtKom", "000001")
                                       Posle = Redovi(m, "lstStavki", "art", "imeart", "altsif", "prik")
                                   End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001|Brasno T-400 1kg|BR-400|D"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajSifKupArt @Sifra_Kup='000001', @Sifra_art='001001', @Sifra_art_Kup='BR-400', @Prik_Fakt='D'", Sql.Log())
    End Sub

    <Fact>
    Public Sub CeniZaKartickiSeZacuvuvaatPoNivo()
        ' a-cenkartkor: card price level 1 gets article 001001 at 55 less 2%; saved, the level typed
        ' again shows the price with the article's name.
        Dim Posle As String() = Nothing
        VoMaska("a-cenkartkor", Sub(m)
                                    Vnesi(m, "txtSifCenKartKor", "1")
                                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                                    Lista.BrisiLista()
                                    ' The price and discount are the fifth and sixth cells, which
                                    ' Redovi reads back as cena and pop.
                                    Lista.DodajRedica({"001001", "", "", "", "55", "2"})
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifCenKartKor", "1")
                                    Posle = Redovi(m, "lstStavki", "art", "imeart", "cena", "pop")
                                End Sub)
        Assert.Empty(Poraki)
        ' ".0000" must be stripped before ".00". Otherwise "55.0000" would first become "5500"
        ' instead of "55".
        Assert.Equal({"001001|Brasno T-400 1kg|55|2"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray())
        Assert.Contains("EXEC SP_ZacuvajCenKartKor @Sifra_CeniKartKor='1', @Sifra_art='001001', @Cena=55, @Popust=2", Sql.Log())
    End Sub

    <Fact>
    Public Sub CeniZaKartickiSeMenuvaat()
        ' a-cenkartkor: card price level 1 gets article 001001 at 40, saved; the level typed again
        ' and its price changed to 45, saved: the old price is removed and the new one kept, with no
        ' message.
        Dim Posle As String() = Nothing
        VoMaska("a-cenkartkor", Sub(m)
                                    ' The same level and article are saved twice, first with 40
                                    ' and then with 45. Each pass reloads the level, clears the
                                    ' grid and adds one row.
                                    For Each Cena As String In {"40", "45"}
                                        Vnesi(m, "txtSifCenKartKor", "1")
                                        Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                                        Lista.BrisiLista()
                                        Lista.DodajRedica({"001001", "", "", "", Cena, "0"})
                                        Pritisni(m, "cmdPotv")
                                    Next
                                    Vnesi(m, "txtSifCenKartKor", "1")
                                    Posle = Redovi(m, "lstStavki", "art", "cena")
                                End Sub)
        Assert.Empty(Poraki)
        ' A single row with 45 shows that the earlier price 40 was not kept beside it.
        Assert.Equal({"001001|45"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray())
        ' The save calls this delete for the whole level, as the log shows.
        Assert.Contains("EXEC sp_BrisiCenKartKor @Sifra_CeniKartKor='1'", Sql.Log())
    End Sub
    <Fact>
    Public Sub GrupataSoIstFinansiskiKodNeSeZacuvuva()
        ' Konfig finizvsys D (a-konfigizm), a-grorg: group G78B with the financial reports' code 78
        ' and unit 78 ticked is refused, since group G78A (seed/99o-baza3.sql) has that code and unit;
        ' with code 79 it is saved.
        Dim Konfig = Sub(Vrednost As String)
                         ' The a-konfigizm screen types the field name, size, value and action,
                         ' then runs cmdObrabotka to store the value.
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "finizvsys"}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     Vnesi(k, p(0), p(1))
                                 Next
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Dim Kod As String = Nothing
        ' This value must be set before the group screen opens. The Finally block sets it back to
        ' "N" even if the screen work throws, because the fixture is shared by later tests.
        Konfig("D")
        Try
            ' Windows from the configuration screen are dropped, so Poraki then holds only what
            ' the group screen shows.
            Poraki.Clear()
            VoMaska("a-grorg", Sub(m)
                                   Vnesi(m, "txtSifra", "G78B")
                                   Vnesi(m, "txtIme", "Grupa 78 B")
                                   Vnesi(m, "txtFinIzvKod", "78")
                                   Dim Lista = CType(SqlStandIn.Kontrola(m, "lstOrgEd"), CheckedListBox)
                                   Lista.Focus()
                                   For i As Integer = 0 To Lista.Items.Count - 1
                                       If CStr(CObj(Lista.Items(i)).getKod).Trim() = "78" Then Lista.SetItemChecked(i, True)
                                   Next
                                   m.SelectNextControl(Lista, True, True, True, True)
                                   Pritisni(m, "cmdPotv")
                                   ' With the code changed to 79, the second save goes through.
                                   Vnesi(m, "txtFinIzvKod", "79")
                                   Pritisni(m, "cmdPotv")
                                   ' Reloading G78B proves that it was stored, and shows which
                                   ' code it was stored with.
                                   Vnesi(m, "txtSifra", "G78B")
                                   Kod = SqlStandIn.Kontrola(m, "txtFinIzvKod").Text
                               End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("78 Postoi Vo G78A So kod 78"))
        Assert.Equal("79", Kod)
        ' The log shows the lookup of groups by code 78 that the refused save ran for G78B.
        Assert.Contains("EXEC sp_DajGrOrgSoFinIzvKod @FinIzvKod=78, @Sif_Grorg='G78B'", Sql.Log())
    End Sub
End Class
