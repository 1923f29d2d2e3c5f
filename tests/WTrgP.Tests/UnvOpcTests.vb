Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The helper procedures the processing, transfer and printing screens call,
''' each through its screen as a user runs it, on the rows of seed/99f-unv.sql (unit 91).
''' </summary>
<Collection("WTrgP")>
Public Class UnvOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    ''' <summary>The options a checklist of choices (IzborOpstChk) gets ticked before "Vo red".</summary>
    Private Cekiraj As Integer() = {}

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' The pointer goes to the screen's corner, away from the windows: Mono places each new main
        ' window further down and right, and where the pointer rests on the end of option aa-pecdok
        ' that its submenu covers, hovering swaps the focus between the two endlessly.
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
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

    ''' <summary>The log lines the stand-in wrote from now on while Akcija runs.</summary>
    Private Function Povici(ByVal Akcija As Action) As String
        Dim Pred As Integer = Sql.Log().Length
        Akcija()
        Return Sql.Log().Substring(Pred)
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

    ''' <summary>A key pressed in the field (its KeyDown handlers).</summary>
    Private Shared Sub Taster(ByVal Ekran As Form, ByVal Ime As String, ByVal Kopce As Keys)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Kopce)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' a-virman where the clients' bank accounts are kept by code (Konfig kom_banki_sifr D): the payer
    ''' 009101 lists its two accounts (SP_PregledKBanki); F10 in the payee's field puts what is due to
    ''' supplier 009102 as the amount (sp_SaldoDob: 500 due less 100 paid; 300 not yet due).
    ''' </summary>
    <Fact>
    Public Sub VirmanGiNudiSmetkiteIDospeanotoNaDobavuvacot()
        Dim Smetki As String = "", Iznos As String = ""
        Izvrsi("UPDATE Konfig SET kom_banki_sifr = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgVirman)(Poraki, SqlStandIn.Meni("a-virman"),
                Sub(v)
                    Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                    Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabOsnoven"), TabPage)
                    Application.DoEvents()
                    Vnesi(v, "txtNalog", "9101")
                    Smetki = String.Join("|", CType(SqlStandIn.Kontrola(v, "lstBan"), ComboBox).Items.Cast(Of Object)().Select(Function(o) o.ToString().Trim()))
                    Vnesi(v, "txtPrimac", "9102")
                    Taster(v, "txtPrimac", Keys.F10)
                    Iznos = SqlStandIn.Kontrola(v, "txtIznos").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET kom_banki_sifr = NULL")
        End Try
        Assert.Contains("300000000091011 Komercijalna banka Glavna", Smetki)
        Assert.Contains("210000000091012 NLB banka", Smetki)
        Assert.Equal(400D, Decimal.Parse(Iznos.Replace(",", ""), Globalization.CultureInfo.InvariantCulture))
    End Sub

    ' Logs in, opens the menu code and hands its screen of type T to Akcija, as MaterijalTests does:
    ' the program's own dialogs (MsgKraj, Izbor) are answered "Vo red", message boxes are written
    ' down in Poraki and closed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            If TypeOf f Is WTrgP.IzborOpstChk Then
                                For Each c As WTrgP.OpstCheckBox In f.Controls.OfType(Of WTrgP.OpstCheckBox)()
                                    c.Checked = Cekiraj.Contains(c.KojPoRed)
                                Next
                            End If
                            Poraki.Add(If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f) & String.Join(" ", Natpisi(f)), String.Join(" ", Natpisi(f))))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        ' The report windows the screen opened go too, so the next start sees none.
                        Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList().ForEach(Sub(f) f.Close())
                        Application.DoEvents()
                    End Try
                End Using
            End Sub)
        Assert.True(Glaven)
    End Sub

    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ' What a screen keeps in its (private) fields, along the path of names.
    Private Shared Function Objekt(ByVal Od As Object, ByVal ParamArray Pat() As String) As Object
        For Each Ime As String In Pat
            Dim Tip As Type = Od.GetType()
            Dim Najdeno As Object = Nothing
            Do While Najdeno Is Nothing AndAlso Tip IsNot Nothing
                Dim p = Tip.GetProperty(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Dim f = Tip.GetField(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Najdeno = If(p IsNot Nothing, p.GetValue(Od, Nothing), If(f IsNot Nothing, f.GetValue(Od), Nothing))
                Tip = Tip.BaseType
            Loop
            Od = Najdeno
        Next
        Return Od
    End Function

    Private Shared Function Natpisi(ByVal c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is Label OrElse TypeOf k Is TextBox, {k.Text}, Natpisi(k)))
    End Function

    ' Keys as a user presses them in the field that has the focus: Tab moves on, Enter reaches its KeyDown.
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As Keys)
        If Kopce = Keys.Tab Then
            Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Else
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Kopce)})
        End If
        Application.DoEvents()
    End Sub

    ' Types each value into the field that has the focus and presses Kopce after it.
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Kopce As Keys, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            Pritisni(Ekran, Kopce)
        Next
    End Sub

    ' A material document: unit, type and number typed into its key fields (Nothing keeps the proposed number).
    Private Shared Sub OtvoriDokument(ByVal Ekran As Form, ByVal Oe As String, ByVal Tip As String, ByVal Broj As String)
        SqlStandIn.Kontrola(Ekran, "txtSifra_oe").Focus()
        Vnesi(Ekran, Keys.Tab, Oe, Tip, Broj)
    End Sub

    ' Items typed into the document's grid: article, quantity and price each, then Enter to the next row.
    Private Shared Sub VnesiStavki(ByVal Ekran As Form, ParamArray Stavki() As String)
        Dim Sifra As Control = CType(Objekt(Ekran, "MatStavki", "txtSifraArt"), Control)
        Sifra.Focus()
        For i As Integer = 0 To Stavki.Length - 1 Step 3
            Vnesi(Ekran, Keys.Enter, Stavki(i), Stavki(i + 1), Stavki(i + 2))
            For k As Integer = 1 To 10
                If Aktivna(Ekran) Is Sifra Then Exit For
                Pritisni(Ekran, Keys.Enter)
            Next
        Next
    End Sub

    ''' <summary>
    ''' a-matdok with the client's balance shown beside it (Konfig prik_saldo_vednas D, limits per
    ''' division LimitPoDiv D): client 009101 shows its balance and what is due (sp_ImaLimitPoDiv,
    ''' sp_SaldoKom); the article typed by its barcode (SP_ArtKod) gets the unit's quantity discount
    ''' (sp_NajdiKolicRabatSoPodelArt); F7 on it shows its lowest purchase price in units 1 and 91 and
    ''' its stock limits (Konfig f7_min_nab_c_koiorg, f7_opt_zal: SP_VratiCena_MinMax,
    ''' SP_VratiZal_MinMaxOpt); a stored invoice printed again is marked for the fiscal printer anew (Konfig
    ''' Mark_0_Vo_Pec_Dok D, sp_mark_0_pec_dok); counting open invoices instead (prik_saldo_vednas K)
    ''' warns when the client's limit of 2 is reached (sp_BrojOtvFakZaKup); the arrows go through the
    ''' unit's invoices (Konfig listaj_dokr_maska D, sp_ListajDokr).
    ''' </summary>
    <Fact>
    Public Sub MaterijalenDokumentPokazuvaSaldoIOtvoreniFakturi()
        Dim Saldo As String = "", Broj As String = "", OtvFakt As String = "", Pecateno As String = "", Listani As String = "", Zacuvano As String = ""
        Izvrsi("UPDATE Konfig SET prik_saldo_vednas = 'D', LimitPoDiv = 'D', Mark_0_Vo_Pec_Dok = 'D', f7_min_nab_c_koiorg = '1,91', f7_opt_zal = 'D'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "91", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "009101")
                    Saldo = SqlStandIn.Kontrola(e, "lbltxtSaldo").Text
                    VnesiStavki(e, "+5310000091001", "20", "100")
                    ' F7 on the item: the stock of all units, with the lowest purchase price and the limits.
                    CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "sifra_art")
                    Application.DoEvents()
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.F7)})
                    Application.DoEvents()
                    Zacuvano = Povici(Sub() Pritisni(e, "cmdPotv"))
                End Sub)
            Pecateno = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "91", "10", Broj)
                    Pritisni(e, "cmdPotvPec")
                End Sub))
            Izvrsi("UPDATE Konfig SET prik_saldo_vednas = 'K', listaj_dokr_maska = 'D'")
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "91", "10", Nothing)
                    Vnesi(e, Keys.Tab, "009101")
                    OtvFakt = SqlStandIn.Kontrola(e, "lbltxtSaldo").Text
                    Pritisni(e, "cmdPonisti")
                    ' The arrows: the first invoice of the unit and the one after it.
                    OtvoriDokument(e, "91", "10", Nothing)
                    Pritisni(e, "cmdPrv")
                    Listani = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Pritisni(e, "cmdNapred")
                    Listani &= "," & SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET prik_saldo_vednas = NULL, LimitPoDiv = NULL, Mark_0_Vo_Pec_Dok = NULL, listaj_dokr_maska = NULL, f7_min_nab_c_koiorg = NULL, f7_opt_zal = NULL")
        End Try
        ' The invoice of 250 from January 2024, all of it due.
        Assert.Equal("250.0000 (250.0000)", Saldo)
        ' F7: the receipt's 80 less 5 %, and unit 91's limits.
        Assert.Contains(Poraki, Function(p) p.Contains("Min.nab.c: 76.0000") AndAlso p.Contains("Org: 91     Min: 2.0000    Max: 20.0000    Opt: 10.0000"))
        ' 20 pieces: the unit's quantity discount of 10 to 49 pieces, 2 %.
        Assert.Contains("@Sifra_art='910001', @Kolic=20,", Zacuvano)
        Assert.Contains("@UcesKol=200,", Zacuvano)
        ' Printed, then marked to go to the fiscal printer again.
        Assert.Contains("EXEC SP_IzmeniDokr @Sifra_oe=91, @Sifra_dok=10, @Broj_Dok=" & Broj, Pecateno)
        Assert.Contains("EXEC sp_mark_0_pec_dok @Sifra_Oe='91', @Sifra_Dok='10', @Broj_Dok='" & Broj & "'", Pecateno)
        ' That invoice and the new one: the limit reached.
        Assert.Equal("2 otv.fakt (L:2.0000)", OtvFakt)
        Assert.Contains("Mnogu otv fak", Poraki)
        Assert.Equal("9100," & Broj, Listani)
    End Sub

    ''' <summary>
    ''' a-gknal: a row inserted before the second posting of journal 10/91 moves that posting down a
    ''' row (sp_ZgolemiRbrNalog).
    ''' </summary>
    <Fact>
    Public Sub VmetnatRedVoNalogotGiPomestuvaSlednite()
        VoMaska(Of WTrgP.MaskGKNal)("a-gknal",
            Sub(e)
                Vnesi(e, "txtSifNal", "10")
                Vnesi(e, "txtBrNal", "91")
                CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "kto")
                Application.DoEvents()
                Pritisni(e, "cmdVmetniRed")
            End Sub)
        Assert.Contains("EXEC sp_ZgolemiRbrNalog @Sifra_Nal=10, @Broj_Nal=91, @RbrOd=2", Sql.Log())
        Assert.Equal("9110:1,9111:3", Vrednost("SELECT group_concat(Kto_Anal || ':' || RbrNalog) FROM (SELECT Kto_Anal, RbrNalog FROM GStav WHERE Sifra_Nal = 10 AND Broj_Nal = 91 ORDER BY Kto_Anal)"))
    End Sub

    ''' <summary>
    ''' a-kartkup's reminder to client 009101 with "write to the diary" ticked: the reminder is entered
    ''' in the diary under the number after the highest (sp_MaxIDDnevnik).
    ''' </summary>
    <Fact>
    Public Sub OpomenataSeZapisuvaVoDnevnikot()
        Dim Posleden As Integer = CInt(Vrednost("SELECT MAX(IdDnevnik) FROM Dnevnik"))
        Sql.VoEkran(Of WTrgP.PodgKartIOS)(Poraki, SqlStandIn.Meni("a-kartkup"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnOpomena"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "chZapisi"), CheckBox).Checked = True
                Vnesi(p, "txtKomint", "9101")
                Pritisni(p, "cmdPrikazi")
            End Sub)
        Assert.Equal("009101", Vrednost("SELECT Sifra_Kup FROM Dnevnik WHERE IdDnevnik = " & (Posleden + 1)))
    End Sub

    ''' <summary>
    ''' a-profak checking limits per division (Konfig komint_vednas_limit D, LimitPoDiv D) and giving the
    ''' promotions of the client's division (PovRabatiVoGrid 2, AkciiPodelKup 1): 12 pieces of 910001
    ''' at 100 for client 009101 (division 91) get the promotion's 10 % (sp_DajAkcRabatZaPodelKup) and
    ''' the unit's quantity discount of 2 %, 1111.32 with 5 % VAT; its limit for the article's division
    ''' (SP_Daj_Diviz_Art: 91) is 1000 (sp_DajLimitZaDiv), so the pro-forma asks first about its
    ''' overdue debt and then warns that the limit is passed by 111.32; answered yes, it is saved.
    ''' </summary>
    <Fact>
    Public Sub ProfakturaNadLimitotNaDivizijataPrasuva()
        Dim Broj As String = ""
        Izvrsi("UPDATE Konfig SET LimitPoDiv = 'D', komint_vednas_limit = 'D', PovRabatiVoGrid = '2', AkciiPodelKup = '1'")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "91", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_nar").Text
                    Vnesi(e, Keys.Tab, "009101")
                    VnesiStavki(e, "910001", "12", "100")
                    Pritisni(e, "cmdPotv")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET LimitPoDiv = NULL, komint_vednas_limit = NULL, PovRabatiVoGrid = NULL, AkciiPodelKup = NULL")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Imadospdol"))
        Assert.Contains(Poraki, Function(p) p.Contains("limit=1000") AndAlso p.Contains("za 111.32"))
        Assert.Contains("@Sifra_art='910001', @Kolic=12, @DokCena=100.00, @MagCena=100.00, @POsn=5, @PTar='002', @Uces=11.8", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajNaracki @Sifra_oe=91, @Sifra_nar=10, @Broj_nar=" & Broj & " OUTPUT", Sql.Log())
    End Sub

    ''' <summary>
    ''' a-vnes_cenpokomint where subgroup 000001 keeps one price (Konfig podgr_isti_ceni): client
    ''' 009101's new price of 120 for 910001 goes, answered yes, also to 910002 of the same subgroup
    ''' (SP_NajdiPodgr).
    ''' </summary>
    <Fact>
    Public Sub CenataOdArtiklotOdiNaCelataPodgrupa()
        Dim Redovi As String = ""
        Izvrsi("UPDATE Konfig SET podgr_isti_ceni = '000001'")
        Try
            VoMaska(Of WTrgP.MaskCenovnik)("a-vnes_cenpokomint",
                Sub(m)
                    Vnesi(m, "txtKom", "009101")
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    Lista.OdiNaRedicaKolona(1, "cena")
                    SqlStandIn.Kontrola(m, "txtCena").Text = "120"
                    Lista.OdiNaRedicaKolona(1, "pop")
                    Application.DoEvents()
                    Lista.OdiNaRedicaKolona(2, "art")
                    Application.DoEvents()
                    For r As Integer = 1 To 2
                        Redovi &= Lista.Pole("art", r).Trim() & "|" & Lista.Pole("cena", r).Trim() & ";"
                    Next
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET podgr_isti_ceni = NULL")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Smeneti ceni na 1 dodatni artikli"))
        Assert.Equal("910001|120;910002|120;", Redovi)
    End Sub

    ''' <summary>Picks a code in a code-list combo box (it fills on entry) and moves on.</summary>
    Private Shared Sub Odberi(ByVal Ekran As Form, ByVal Ime As String, ByVal Sifra As String)
        Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(Ekran, Ime), ComboBox)
        Lista.Focus()
        Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(s) s.Sifra.Trim() = Sifra)
        Ekran.SelectNextControl(Lista, True, True, True, True)
    End Sub

    ''' <summary>
    ''' a-katart with unique alternative codes (Konfig alt_sif_uniq D): a new article gets the code
    ''' after the highest one, 0091000 of article 910001 (sp_Daj_Sledna_Alt_Sifra).
    ''' </summary>
    <Fact>
    Public Sub NovArtiklGoDobivaSlednataAlternativnaSifra()
        Dim Log As String = ""
        Izvrsi("UPDATE Konfig SET alt_sif_uniq = 'D'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskArt)("a-katart",
                Sub(m)
                    Vnesi(m, "txtSifra", "910009")
                    Vnesi(m, "txtIme", "Artikl 91 nov")
                    Odberi(m, "lstSifTar", "002")
                    Vnesi(m, "txtEdM", "kom")
                    Vnesi(m, "txtMatUsl", "M")
                    Odberi(m, "lstSifPodg", "000001")
                    Pritisni(m, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET alt_sif_uniq = NULL")
        End Try
        Assert.Contains("EXEC SP_ZacuvajArtikl @Sifra_Art='910009'", Log)
        Assert.Contains("@AltSifra='0091001'", Log)
    End Sub

    ''' <summary>
    ''' a-servis_rn_priem in a car dealer's installation (Konfig autoauto D): client 009101's one vehicle
    ''' becomes the work order's product (sp_Daj_1_Voz_Kup); supplier 009102 has none, which the program
    ''' says.
    ''' </summary>
    <Fact>
    Public Sub ServisniotNalogGoPredlagaVoziloto()
        Dim Vozilo As String = ""
        Izvrsi("UPDATE Konfig SET autoauto = 'D'")
        Try
            VoMaska(Of WTrgP.MaskRabNServis)("a-servis_rn_priem",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "1")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Vnesi(m, "txtSifKup", "009101")
                    Vozilo = SqlStandIn.Kontrola(m, "txtSifProiz").Text & "|" & SqlStandIn.Kontrola(m, "lblImeArt").Text
                    Vnesi(m, "txtSifKup", "009102")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET autoauto = NULL")
        End Try
        Assert.Equal("910003|Vozilo 91", Vozilo)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vozila za kup"))
    End Sub

    ''' <summary>
    ''' a-servis_rn_priem in a car dealer's installation (Konfig autoauto D, servis_fra_org_rabnal D):
    ''' service order 68/1, of type A with its contract dates set, opened again shows the discount of the first line of its parts
    ''' requisition 68/50/1 (10 %).
    ''' </summary>
    <Fact>
    Public Sub ServisniotNalogGoPokazuvaRabatotOdTrebovanjeto()
        Dim Rabat As String = ""
        Izvrsi("UPDATE Konfig SET autoauto = 'D', servis_fra_org_rabnal = 'D'")
        Izvrsi("UPDATE RabNal SET Tip_RabNal = 'A', Datum_Dog = '2024-05-10 00:00:00', Datum_Rok = '2024-05-20 00:00:00' WHERE Sifra_oeRab = 68 AND Broj_RabN = 1")
        Izvrsi("UPDATE Stavr SET Uces = 10 WHERE Sifra_OE = 68 AND Sifra_Dok = 50 AND Broj_Dok = 1")
        Try
            VoMaska(Of WTrgP.MaskRabNServis)("a-servis_rn_priem",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "68")
                    Vnesi(m, "txtBrRabNal", "1")
                    Rabat = SqlStandIn.Kontrola(m, "txtProcRabat").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Stavr SET Uces = 0 WHERE Sifra_OE = 68 AND Sifra_Dok = 50 AND Broj_Dok = 1")
            Izvrsi("UPDATE RabNal SET Tip_RabNal = NULL, Datum_Dog = NULL, Datum_Rok = NULL WHERE Sifra_oeRab = 68 AND Broj_RabN = 1")
            Izvrsi("UPDATE Konfig SET autoauto = NULL, servis_fra_org_rabnal = NULL")
        End Try
        Assert.Equal(10D, Decimal.Parse(Rabat, Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' a-analvoz on the grid: the row of vehicle 910004, "the statement of conformity" and "print the
    ''' invoice" chosen: the statement proposes the vehicle's confirmation P-9104
    ''' (sp_daj_potvrda_art_ser) and keeps it for the vehicle (sp_set_potvrda_art_ser; without Konfig
    ''' MatDokSoSerBr D no chassis goes with it); the
    ''' invoice is the delivery note 91/140/9110 that sold it (sp_najdi_faktura_za_art), printed on the
    ''' plain form (sp_set_spec_forma_pec) with the row's text above the items, which is then put back
    ''' (sp_set_tekstpred).
    ''' </summary>
    <Fact>
    Public Sub VoziloPecatiFakturataSoKojaEProdadeno()
        Dim Log As String = ""
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.PodgAnalVozila)("a-analvoz",
                Sub(p)
                    Vnesi(p, "txtOrgEd", "91")
                    CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                    Datum(p, "txtOd", #1/1/2024#)
                    Datum(p, "txtDo", #12/31/2024#)
                    CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                    Pritisni(p, "cmdPrikazi")
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Tabela As DataTable = CType(GetType(WTrgP.IzvPreglOpst).GetProperty("gTabelata", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Izv, Nothing), DataTable)
                    Dim Red As Integer = Tabela.Rows.IndexOf(Tabela.Select("Sifra_Art = '910004'").Single())
                    ' Double-clicks on the vehicle's row: the statement, then the invoice.
                    For Each Opcija As Integer In {0, 2}
                        Cekiraj = {Opcija}
                        GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Izv, New Object() {Red, "Sifra_Art"})
                        Application.DoEvents()
                    Next
                End Sub))
        Finally
            Cekiraj = {}
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("P-9104"))
        Assert.Equal("P-9104", Vrednost("SELECT PotvrdaBr FROM PotvrdaArtSer WHERE Sifra_Art = '910004' AND KontrSer = ''"))
        Assert.Contains("EXEC sp_najdi_faktura_za_art @Sifra_Art='910004'", Log)
        Assert.Contains("EXEC sp_set_spec_forma_pec @Sifra_Oe=91, @Sifra_Dok=140, @Broj_Dok=9110, @Spec_Forma_Pec=''", Log)
        Assert.Contains("EXEC sp_set_tekstpred @Sifra_Oe=91, @Sifra_Dok=140, @Broj_Dok=9110, @TekstPred='Garancija 2 godini'", Log)
        Assert.Contains("EXEC sp_PodigniDokrSite @Sifra_OE=91, @Sifra_Dok=140, @Broj_Dok=9110", Log)
        Assert.Equal("Garancija 2 godini", Vrednost("SELECT TekstPred FROM Dokr WHERE Sifra_oe = 91 AND Sifra_dok = 140 AND Broj_dok = 9110"))
    End Sub

    ''' <summary>
    ''' a-toplistavred where the group lists go by name (Konfig podrcombopoime G): the groups are listed
    ''' in the order of their names (sp_Podigni_Sifrovnik_PoIme).
    ''' </summary>
    <Fact>
    Public Sub GrupiteSeRedatPoIme()
        Dim Grupi As String = ""
        Izvrsi("UPDATE Konfig SET podrcombopoime = 'G'")
        Try
            Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistavred"),
                Sub(p)
                    Grupi = String.Join("|", CType(SqlStandIn.Kontrola(p, "lstGrupa"), ListBox).Items.Cast(Of WTrgP.ArrListBox)().Select(Function(o) o.getIme))
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET podrcombopoime = NULL")
        End Try
        ' The other parts' groups come between them: these three stand in the order of their names.
        Dim Mesta = {"(945) Grupa 945", "(002) Pijaloci", "(001) Prehrana"}.Select(Function(g) Array.IndexOf(Grupi.Split("|"c), g)).ToArray()
        Assert.True(Mesta(0) >= 0 AndAlso Mesta(0) < Mesta(1) AndAlso Mesta(1) < Mesta(2), Grupi)
    End Sub

    ''' <summary>
    ''' a-kartanal with the users' filter privileges on (Konfig privfiltoper D): operator may see account
    ''' 9111 only, so the account field comes set to it and locked (sp_PodigniPrivFilt_Run).
    ''' </summary>
    <Fact>
    Public Sub PrivilegijataGoZakluciKontoto()
        Dim Konto As String = "", Zaklucen As Boolean
        Izvrsi("UPDATE Konfig SET privfiltoper = 'D'")
        Izvrsi("INSERT INTO Priv_User (NIme_User, TipPrivil, ImePrivil, PrivilSodrz, OpcMeni) VALUES ('operator', 'FiksnaVrednostPole', 'Kto_Anal', '9111', 'a-kartanal')")
        Try
            Sql.VoEkran(Of WTrgP.PodgKartAnal)(Poraki, SqlStandIn.Meni("a-kartanal"),
                Sub(p)
                    Dim Pole As TextBox = CType(SqlStandIn.Kontrola(p, "txtKto"), TextBox)
                    Konto = Pole.Text
                    Zaklucen = Pole.ReadOnly
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET privfiltoper = NULL")
            Izvrsi("DELETE FROM Priv_User WHERE NIme_User = 'operator' AND OpcMeni = 'a-kartanal'")
        End Try
        Assert.Equal("9111", Konto)
        Assert.True(Zaklucen)
    End Sub

    ''' <summary>
    ''' a-barajdok over the general ledger (GLK): a part of the description and the amount find the
    ''' postings of unit 91 (sp_BarajDok_GLK).
    ''' </summary>
    <Fact>
    Public Sub BaranjeVoGlavnataKnigaGoNaogaKnizenjeto()
        Dim Najdeno As String = ""
        Sql.VoEkran(Of WTrgP.PodgBarajDok)(Poraki, SqlStandIn.Meni("a-barajdok"),
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "rbGlk"), RadioButton).Checked = True
                Vnesi(e, "txtDelExtBr", "plata 91")
                Vnesi(e, "txtIznos_Od", "100")
                Pritisni(e, "cmdPrik")
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstStavDok")
                For i As Integer = 1 To CInt(Lista.BrojNaRedici)
                    If CStr(Lista.Pole("extbr", i)).Trim() = "" Then Continue For
                    Najdeno &= Lista.Pole("intbr", i) & " " & Lista.Pole("extbr", i) & " " & Lista.Pole("dolzi", i) & " " & Lista.Pole("pobar", i) & " " & Lista.Pole("nalog", i) & " " & Lista.Pole("konto", i) & ";"
                Next
            End Sub)
        Assert.Equal("B-9101 Uplata 91 100.00 0.00 10/91 9110;B-9102 Isplata 91 0.00 100.00 10/91 9111;", Najdeno)
    End Sub

End Class
