Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The jobs of menus Pocetno (password, privileges, configuration, settings, backup, system log),
''' Podesuvanja (journals), Drugi raboti (postings, settlements) and Servisni proc. and of the
''' stock counts, run from their menu entries against the SQL Server stand-in, each with one
''' harmless mistake that the program answers with its own message where it has one.
''' </summary>
<Collection("WTrgP")>
Public Class PostavkiTests
    Private ReadOnly Sql As SqlStandIn

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Starts the program, logs in as Korisnik with the first password of Lozinki (the next one
    ''' when the login is refused) and opens menu code Kod: the screen of type T is handed to
    ''' Akcija, every other window (message boxes) is written down and closed. Returns the texts
    ''' of the messages; Nothing when the main window did not come.
    ''' </summary>
    Private Function Otvori(Of T As Form)(ByVal Korisnik As String, ByVal Lozinki As String(), ByVal Kod As String, ByVal Akcija As Action(Of T)) As List(Of String)
        Dim Poraki As New List(Of String), Zatvoreni As New List(Of Form)
        Dim Obid As Integer = 0
        Dim Tekst = Function(f As Form) SqlStandIn.TekstNaPoraka(f) & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(l) l.Text))
        Dim Glaven As Boolean = Sql.Zapocni("", "",
            Sub(f)
                If TypeOf f Is WTrgP.KorNajavi AndAlso Obid < Lozinki.Length Then
                    Obid += 1
                    SqlStandIn.VnesiNajava(f, Korisnik, Lozinki(Obid - 1))
                Else
                    Poraki.Add(Tekst(f))
                    Zatvoreni.Add(f)
                    f.Close()
                End If
            End Sub,
            Sub(g)
                Dim Videni As New List(Of Form)
                Dim Nadvor = Function(Ekran As Boolean) Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not f.IsMdiChild AndAlso f IsNot g AndAlso Not Videni.Contains(f) AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst AndAlso TypeOf f Is T = Ekran).ToList()
                Using ZaEkran As New Timer With {.Interval = 200}, ZaPoraki As New Timer With {.Interval = 200}
                    AddHandler ZaEkran.Tick, Sub() Nadvor(True).ForEach(Sub(f)
                                                                           Videni.Add(f)
                                                                           Akcija(CType(f, T))
                                                                           f.Close()
                                                                       End Sub)
                    AddHandler ZaPoraki.Tick, Sub() Nadvor(False).ForEach(Sub(f)
                                                                             Videni.Add(f)
                                                                             Zatvoreni.Add(f)
                                                                             Poraki.Add(Tekst(f))
                                                                             f.Close()
                                                                         End Sub)
                    ZaEkran.Start() : ZaPoraki.Start()
                    WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                    Dim Vnatre As T = g.MdiChildren.OfType(Of T)().SingleOrDefault()
                    ' A screen left open (after a failure) would ask its question while the main
                    ' window closes, where nothing answers it.
                    Try
                        If Vnatre IsNot Nothing Then Akcija(Vnatre)
                    Finally
                        If Vnatre IsNot Nothing AndAlso Not Vnatre.IsDisposed Then Vnatre.Dispose()
                        ' A message shown modally is only hidden by Close: disposed here, where
                        ' no finalizer does it later (Mono's fails there and ends the process).
                        Zatvoreni.Where(Function(f) Not f.IsDisposed).ToList().ForEach(Sub(f) f.Dispose())
                    End Try
                End Using
            End Sub)
        Return If(Glaven, Poraki, Nothing)
    End Function

    ''' <summary>Types Tekst into a field of the screen as a user does, leaving it so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String)
        Dim k As Control = SqlStandIn.Kontrola(Ekran, Pole)
        k.Focus()
        k.Text = Tekst
        Ekran.SelectNextControl(k, True, True, True, True)
    End Sub

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Pole As String, ByVal Datum As Date)
        Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        k.Focus()
        k.Value = Datum
        Ekran.SelectNextControl(k, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Pole As String)
        Dim k As CheckBox = CType(SqlStandIn.Kontrola(Ekran, Pole), CheckBox)
        k.Focus()
        k.Checked = True
        Ekran.SelectNextControl(k, True, True, True, True)
    End Sub

    ''' <summary>The rows of the report window the screen opened, which is then closed.</summary>
    Private Shared Function RedoviVoIzvestaj() As Integer
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        RedoviVoIzvestaj = Viewer.Controls.OfType(Of DataGridView)().Single().RowCount
        Izv.Close()
    End Function

    ''' <summary>
    ''' Writes Konfig.xml anew. Zemi.ZemiKonfig leaves its reader open when it finds the element,
    ''' and Mono then empties a file it is asked to overwrite, so the new file replaces it.
    ''' </summary>
    Private Shared Sub ZapisiKonfig(ByVal Konfig As String, ByVal Tekst As String)
        File.WriteAllText(Konfig & ".nov", Tekst)
        File.Delete(Konfig)
        File.Move(Konfig & ".nov", Konfig)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub LozinkaSeMenuvaSamoSoTocnataStara()
        Dim Smeni = Function(Stara As String) Otvori(Of WTrgP.PromLozinka)("prodavac", {"prodavac"}, "a-password",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtIzbor1").Text = Stara
                SqlStandIn.Kontrola(e, "txtIzbor2").Text = "nova1"
                SqlStandIn.Kontrola(e, "txtIzbor3").Text = "nova1"
                Klikni(e, "KopceDA")
            End Sub)

        ' A wrong old password: the server refuses it and the program says so.
        Dim Poraki As List(Of String) = Smeni("pogresna")
        Assert.Contains(Poraki, Function(p) p.Contains("Old (current) password incorrect"))
        Assert.Contains(Poraki, Function(p) p.Contains("Neuspesno"))
        Assert.Contains(Smeni("prodavac"), Function(p) p.Contains("Uspesno"))
        ' A new start: the old password is refused (error 18456), the new one logs in.
        Assert.NotNull(Otvori(Of WTrgP.PromLozinka)("prodavac", {"prodavac", "nova1"}, Nothing, Nothing))
        Assert.Contains("LOGIN prodavac database wtrg: login failed", Sql.Log())
        Assert.EndsWith("LOGIN prodavac database wtrg", Sql.Log().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last(Function(r) r.Contains("LOGIN prodavac")))
    End Sub

    <Fact>
    Public Sub PravotoNaGrupataVaziZaNejziniotKorisnik()
        ' The operator takes away (and then gives back) role prodavaci's right to a-konfceni, which
        ' the operation's default (Operacii) gives; a member of the role finds it at the next login.
        Dim Dodeli = Sub(Moze As Boolean) Otvori(Of WTrgP.MaskPriv)("operator", {"lozinka"}, "a-privil",
            Sub(e)
                Vnesi(e, "txtGrupa", "prodavaci")
                Dim Priv As WTrgP.BazaPriv = CType(GetType(WTrgP.MaskPriv).GetField("_MoiPriv", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), WTrgP.BazaPriv)
                Dim Konfceni As WTrgP.BazaPriv.Privilegija = Priv.SitePrivil.Where(Function(r) r IsNot Nothing).SelectMany(Function(r) r.Skip(1)).First(Function(p) p.Operacija = "a-konfceni")
                Konfceni.NaEkranPrez(1).Checked = Moze
                Konfceni.NaEkranPrez(2).Checked = Not Moze
                Klikni(e, "cmdPotv")
                Klikni(e, "cmdKraj")
            End Sub)
        ' The member's password may have been changed by the password's test.
        Dim Konf = Function()
                       Dim Otvoren As Boolean = False
                       Dim Ekran As Action(Of WTrgP.MaskKonfCeni) = Sub(e)
                                                                        Otvoren = True
                                                                        Klikni(e, "cmdKraj")
                                                                    End Sub
                       Dim Poraki = Otvori("prodavac", {"prodavac", "nova1"}, "a-konfceni", Ekran)
                       Return If(Otvoren, "", String.Join(vbLf, Poraki))
                   End Function

        Assert.Equal("", Konf())
        Dodeli(False)
        Assert.Contains("EXEC sp_ZacuvajPrivilegija @Sifra_GrKor='prodavaci', @Operacija='a-konfceni', @Gener_moze='N'", Sql.Log())
        Assert.Contains("Nedov ovlast", Konf())
        Dodeli(True)
        Assert.Equal("", Konf())
    End Sub

    <Fact>
    Public Sub PosebnoPravoNaOperacijaBezPravoPoDefaultSeZacuvuva()
        ' Role prodavaci gets only the separate right to add on an operation that Operacii does not
        ' give (its first box is clear); the right is saved and comes back when the role is read.
        Dim Operacija As String = "", Procitano As Boolean
        Dim Redovi = Function(e As WTrgP.MaskPriv) CType(GetType(WTrgP.MaskPriv).GetField("_MoiPriv", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), WTrgP.BazaPriv).SitePrivil.Where(Function(r) r IsNot Nothing).SelectMany(Function(r) r.Skip(1))
        Otvori(Of WTrgP.MaskPriv)("operator", {"lozinka"}, "a-privil",
            Sub(e)
                Vnesi(e, "txtGrupa", "prodavaci")
                Dim Red As WTrgP.BazaPriv.Privilegija = Redovi(e).First(Function(p) Not p.NaEkranPrez(0).Checked AndAlso Not p.NaEkranPrez(1).Checked AndAlso Not p.NaEkranPrez(2).Checked AndAlso Not p.NaEkranPrez(3).Checked)
                Operacija = Red.Operacija
                Red.NaEkranPrez(3).Checked = True
                Klikni(e, "cmdPotv")
                ' The screen starts anew; the same role brings its stored rights back.
                Vnesi(e, "txtGrupa", "prodavaci")
                Procitano = Redovi(e).First(Function(p) p.Operacija = Operacija).NaEkranPrez(3).Checked
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_ZacuvajPrivilegija @Sifra_GrKor='prodavaci', @Operacija='" & Operacija & "', @Gener_moze='', @Vnes='D'", Sql.Log())
        Assert.True(Procitano)
    End Sub

    <Fact>
    Public Sub KonfiguracijaNaCeniSeZacuvuvaIPovtornoSeCita()
        Dim Procitano As Boolean
        Otvori(Of WTrgP.MaskKonfCeni)("operator", {"lozinka"}, "a-konfceni",
            Sub(e)
                Vnesi(e, "txtSifDok", "10")
                Vnesi(e, "txtSifOe", "1")
                Stikliraj(e, "chkDaliMoze")
                Klikni(e, "cmdPotv")
                ' The screen starts anew; the same key brings the stored row back.
                Vnesi(e, "txtSifDok", "10")
                Vnesi(e, "txtSifOe", "1")
                Procitano = CType(SqlStandIn.Kontrola(e, "chkDaliMoze"), CheckBox).Checked
                Klikni(e, "cmdPonisti")
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC SP_ZacuvajKonfCeni @sifra_dok=10, @sifra_oe=1, @sifra_prim=0, @DaliMoze='D'", Sql.Log())
        Assert.True(Procitano)
    End Sub

    <Fact>
    Public Sub BackupZapisuvaKopijaNaBazata()
        ' The stand-in runs in the tests' folder, where "C:\BckP\" (the default folder) is made.
        Dim Fajl As String = Path.Combine(Environment.CurrentDirectory, "C:", "BckP", "pbckwtrg.bak")
        Dim Konfig As String = Path.Combine(Sql.Papka, "Konfig.xml")
        Dim Original As String = File.ReadAllText(Konfig)
        Dim Tekst As String = ""
        Dim Zapisi = Function() Otvori(Of WTrgP.ObrBackupBaza)("operator", {"lozinka"}, "a-backupbaza",
            Sub(e)
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Klikni(e, "cmdKraj")
            End Sub)

        Try
            Assert.Empty(Zapisi())
            Assert.Equal("Uspesno", Tekst)
            Assert.Equal("SQLite format 3", Text.Encoding.ASCII.GetString(File.ReadAllBytes(Fajl), 0, 15))
            ' A backup folder (Konfig.xml PatekaBackup) the server cannot write to.
            ZapisiKonfig(Konfig, Original.Replace("</Konfig>", "<PatekaBackup>/proc/nema/</PatekaBackup></Konfig>"))
            Assert.Contains(Zapisi(), Function(p) p.Contains("Cannot open backup device '/proc/nema/pbckwtrg.bak'"))
            Assert.Equal("Neuspesno", Tekst)
        Finally
            ZapisiKonfig(Konfig, Original)
            If File.Exists(Fajl) Then Directory.Delete(Path.GetDirectoryName(Fajl), True)
        End Try
    End Sub

    <Fact>
    Public Sub LogotGiPokazuvaZapisaniteNastani()
        Dim Denovi As New List(Of String)
        Dim Redovi As Integer
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.PodgPregledLog)("operator", {"lozinka"}, "a-log",
            Sub(e)
                ' No log chosen: the program asks for its name.
                Klikni(e, "cmdPrikazi")
                SqlStandIn.Kontrola(e, "cboImeLog").Text = "Prenos"
                Klikni(e, "cmdLog")
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstStavki")
                For i As Integer = 1 To Lista.BrojNaRedici
                    Denovi.Add(Lista.Pole("Ime", i) & " " & Lista.Pole("Datum", i))
                Next
                ' Back in the name field, the report prints that log's events of the chosen days.
                SqlStandIn.Kontrola(e, "cboImeLog").Focus()
                Klikni(e, "cmdPrikazi")
                Redovi = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vn ime"))
        Assert.Contains("Prenos " & Date.Today.ToString("yyyy-MM-dd"), Denovi)
        Assert.Contains("EXEC sp_Pregl_Log @ImeLog='Prenos'", Sql.Log())
        Assert.Equal(2, Redovi)
    End Sub

    <Fact>
    Public Sub PopisSeZacuvuvaSoTipoviteNaKusokIVisok()
        Dim Opis As String = ""
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.MaskPopis)("operator", {"lozinka"}, "a-popis",
            Sub(e)
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", New Date(2026, 12, 20))
                Vnesi(e, "txtOpis", "Godisen popis")
                Vnesi(e, "txtCelosen", "D")
                ' The surplus type (992, in) given for the shortage: the program refuses it.
                Vnesi(e, "txtSifDokK", "992")
                Vnesi(e, "txtSifDokV", "992")
                Klikni(e, "cmdPotv")
                Vnesi(e, "txtSifDokK", "991")
                Klikni(e, "cmdPotv")
                ' The same unit and day bring the stored count back.
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", New Date(2026, 12, 20))
                Opis = SqlStandIn.Kontrola(e, "txtOpis").Text & " " & SqlStandIn.Kontrola(e, "txtSifDokK").Text
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("992 Trebaneg"))
        Assert.Contains("EXEC SP_ZacuvajPopis @Sifra_OE='1', @Datum='2026-12-20 00:00:00.000', @Opis='Godisen popis', @Celosen='D', @Zatvoren='N', @Izmenet='', @Sifra_dokK=991, @Sifra_dokV=992", Sql.Log())
        Assert.Equal("Godisen popis 991", Opis)
    End Sub

    <Fact>
    Public Sub PopisnaListaSeZacuvuvaCitaIPecati()
        Dim Redovi As New List(Of String)
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.MaskLPopis)("operator", {"lozinka"}, "a-lpopis",
            Sub(e)
                ' Sheet 2 of the count of unit 1 on 30.11.2026, one article counted.
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", New Date(2026, 11, 30))
                Vnesi(e, "txtBrLPopis", "2")
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstLPopis")
                Lista.Stavi("art", 1, "002001")
                Lista.Stavi("kol", 1, "9")
                Klikni(e, "cmdPotv")
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", New Date(2026, 11, 30))
                Vnesi(e, "txtBrLPopis", "2")
                For i As Integer = 1 To Lista.BrojNaRedici
                    Redovi.Add(Lista.Pole("art", i) & " " & Lista.Pole("imeart", i) & " " & Lista.Pole("edm", i) & " " & Lista.Pole("kol", i))
                Next
                ' F3: saved again and printed.
                Klikni(e, "cmdPotvPec")
                ' A new sheet numbered 1001 to 9999 is not allowed.
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", New Date(2026, 11, 30))
                Vnesi(e, "txtBrLPopis", "1500")
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("002001 Sok portokal 1l l 9.0000", Redovi)
        Assert.Contains("EXEC sp_Pregled_LPopisArt @Sifra_OE=1, @Datum='2026-11-30 00:00:00.000', @BrojLista=2, @SoCeni='D'", Sql.Log())
        Assert.Contains(Poraki, Function(p) p.Contains("Dozv br pop L"))
    End Sub

    <Fact>
    Public Sub PopisniListiSeGeneriraatOdZalihata()
        Dim Tekst As New List(Of String)
        Dim Generiraj = Sub(Datum As Date) Otvori(Of WTrgP.ObrGenPopis)("operator", {"lozinka"}, "a-genpop",
            Sub(e)
                Vnesi(e, "txtSifOE", "1")
                VnesiDatum(e, "txtDatum", Datum)
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                Klikni(e, "cmdKraj")
            End Sub)

        ' The count of 30.11.2026 has its sheets already: the program generates nothing.
        Generiraj(New Date(2026, 11, 30))
        Generiraj(New Date(2026, 12, 10))
        Assert.Equal({"Postoilpop", "Uspesno"}, Tekst.Select(Function(t) t.Trim()).ToArray())
        Assert.Contains("EXEC SP_ZacuvajLPopis @IDPopis=2, @Broj=1, @Sifra_art='001001', @Popis=", Sql.Log())
    End Sub

    <Fact>
    Public Sub SporedbaNaPopisiIBlankoPopisnaLista()
        Dim Sporedba, Lista As Integer
        Otvori(Of WTrgP.PodgSporPopisi)("operator", {"lozinka"}, "a-spor_popisi",
            Sub(e)
                Vnesi(e, "txtOrgEd", "1")
                Stikliraj(e, "chSite")
                Klikni(e, "cmdPrikazi")
                Sporedba = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.PodgBlanPopLista)("operator", {"lozinka"}, "a-blan_pop_lista",
            Sub(e)
                ' No unit: the program asks for one.
                Vnesi(e, "txtOrgEd", "")
                Klikni(e, "cmdPrikazi")
                Vnesi(e, "txtOrgEd", "1")
                Klikni(e, "cmdPrikazi")
                Lista = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        ' The seeded count's two articles, with their book stock (sp_PopisiSporedba), at least.
        Assert.True(Sporedba >= 2)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe @Sifra_OE=1", Sql.Log())
        Assert.True(Lista > 0)
    End Sub

    <Fact>
    Public Sub SlednotoBrojNaDokumentSeZapisuvaIGoPredlagaNoviotDokument()
        Dim Tekst As String = "", Sleden As String = ""
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrSledenBrDok)("operator", {"lozinka"}, "a-sledenbrdok",
            Sub(e)
                ' No unit given: the program asks for it.
                Klikni(e, "cmdObrabotka")
                Vnesi(e, "txtSifra_Oe", "1")
                Vnesi(e, "txtSifra_Dok", "992")
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' The number a new financial document of the unit and type is offered.
                Dim FinDok As New WTrgP.BazaFinDok With {.Sifra_OE = "1", .Sifra_Dok = "992"}
                Sleden = FinDok.SledenBroj()
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vnesete Organizaciona edinica"))
        Assert.Contains("1-992    Broj 2.", Tekst)
        Assert.Equal("3", Sleden)
    End Sub

    <Fact>
    Public Sub BrojotNaNalogotSePrenesuvaVoMaterijalniotDokument()
        Dim Tekst As String = ""
        Dim Postavi = Function() Otvori(Of WTrgP.ObrBrisiAnFinDok)("operator", {"lozinka"}, "a-postav-brnal",
            Sub(e)
                Vnesi(e, "txtSifra_Oe", "1")
                Vnesi(e, "txtSifra_Dok", "992")
                Vnesi(e, "txtBroj_Dok", "1")
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Empty(Postavi())
        Assert.Equal("Dokumentot 1-992/1 e ispraven", Tekst.Trim())
        Assert.Contains("SQL: Update Dokr Set Broj_Nal = @Broj_Nal WHERE Sifra_Oe = @Sifra_Oe And Sifra_dok = @Sifra_dok And Broj_Dok = @Broj_Dok -- @Broj_Nal=5", Sql.Log())
        ' Once the document has its journal, the program refuses to set it again.
        Assert.Contains(Postavi(), Function(p) p.Contains("Dokumentot e proknizan vo nalog"))
    End Sub

    ''' <summary>
    ''' Logs in as the member of role prodavaci (with the password the password's test may have
    ''' given) and runs Akcija in the main window with the user's rights read as the program reads
    ''' them (modPrv.TekKorisnik).
    ''' </summary>
    Private Sub KakoProdavac(ByVal Akcija As Action(Of WTrgP.Korisnik))
        Dim Lozinki As New Queue(Of String)({"prodavac", "nova1"})
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "prodavac", Lozinki.Dequeue()) Else f.Close(),
                                Sub(g) Akcija(CType(SqlStandIn.ModPrv.GetField("TekKorisnik").GetValue(Nothing), WTrgP.Korisnik))))
    End Sub

    <Fact>
    Public Sub DozvolenitePraviNaTipoviDokumentiVazatZaKorisnikotNaGrupata()
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.MaskPrivOrgTip)("operator", {"lozinka"}, "a-privorgtip",
            Sub(e)
                Vnesi(e, "txtGrupa", "prodavaci")
                Dim Priv As WTrgP.BazaPrivOrgTip = CType(GetType(WTrgP.MaskPrivOrgTip).GetField("_MoiPriv", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), WTrgP.BazaPrivOrgTip)
                ' Document type 10 only; the tabs of units and journals stay all alike, which the
                ' program points out as it saves.
                Priv.SitePrivil(1).First(Function(p) p.Sifra = "10").NaEkranPrez(0).Checked = True
                Klikni(e, "cmdPotv")
                Klikni(e, "cmdKraj")
            End Sub)
        Dim Dozvoleni As New List(Of Boolean)
        KakoProdavac(Sub(k)
                         Dozvoleni.Add(k.ProvDozvOrgTip("1", "10", "", WTrgP.SostDataObj.DefiniranNov, False, ""))
                         Dozvoleni.Add(k.ProvDozvOrgTip("1", "20", "", WTrgP.SostDataObj.DefiniranNov, False, ""))
                     End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Priv se dozv"))
        Assert.Contains("EXEC sp_ZacuvajPrivOrgTip @Sifra_GrKor='prodavaci', @Sifra_oe=NULL, @Sifra_dok=10", Sql.Log())
        Assert.Equal({True, False}, Dozvoleni.ToArray())
    End Sub

    <Fact>
    Public Sub KonceptotNaGrupataVaziZaNejziniotKorisnik()
        Otvori(Of WTrgP.MaskPrivKoncept)("operator", {"lozinka"}, "a-priv-koncept",
            Sub(e)
                Vnesi(e, "txtGrupa", "prodavaci")
                ' No purchase prices for the role, but the document price of goods out.
                Stikliraj(e, "chkNabavniCeni")
                CType(SqlStandIn.Kontrola(e, "chkNabavniCeni"), CheckBox).Checked = False
                Stikliraj(e, "chkDozvoliDokCenaIzlez")
                Klikni(e, "cmdPotv")
                Klikni(e, "cmdKraj")
            End Sub)
        Dim Koncept As String = ""
        KakoProdavac(Sub(k) Koncept = k.ProvPrivKoncept(WTrgP.Korisnik.PrivKoncept.NabavniCeni) & k.ProvPrivKoncept(WTrgP.Korisnik.PrivKoncept.DozvoliDokCenaIzlez))

        Assert.Contains("EXEC SP_ZacuvajPrivKoncept @Sifra_GrKor='prodavaci', @NabavniCeni='N'", Sql.Log())
        Assert.Equal("ND", Koncept)
    End Sub

    <Fact>
    Public Sub KorisniciPoGrupi()
        Dim Redovi As Integer
        Otvori(Of WTrgP.PodgPrGrOrgEd)("operator", {"lozinka"}, "a-kor_po_grupi",
            Sub(e)
                Klikni(e, "cmdPrikazi")
                Redovi = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        ' operator in public and db_owner, prodavac in public and prodavaci.
        Assert.True(Redovi >= 4)
        Assert.Contains("EXEC sp_KorVoGrupi", Sql.Log())
    End Sub

    <Fact>
    Public Sub FilterPrivilegijaNaKorisnikSeZacuvuvaICita()
        Dim Procitano As String = ""
        Otvori(Of WTrgP.MaskPrivFiltOper)("operator", {"lozinka"}, "a-privfilt_oper",
            Sub(e)
                Dim Kluc = Sub()
                               Vnesi(e, "txtNIme_User", "prodavac")
                               Dim Tip As ComboBox = CType(SqlStandIn.Kontrola(e, "lstTipPrivil"), ComboBox)
                               Tip.Focus()
                               Tip.SelectedIndex = Tip.FindString("(MeniSistem)")
                               e.SelectNextControl(Tip, True, True, True, True)
                               Vnesi(e, "txtOpcMeni", "")
                           End Sub
                Kluc()
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstPrivFiltOper")
                Lista.Stavi("imeprivil", 1, "Meni")
                Lista.Stavi("privilsodrz", 1, "M1")
                Klikni(e, "cmdPotv")
                Kluc()
                Procitano = Lista.Pole("imeprivil", 1) & " " & Lista.Pole("privilsodrz", 1)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_ZacuvajPrivFiltOper @NIme_User='prodavac', @TipPrivil='MeniSistem', @PodTipPrivil='', @OpcMeni='', @ImePrivil='Meni', @PrivilSodrz='M1'", Sql.Log())
        Assert.Equal("Meni M1", Procitano)
    End Sub

    ''' <summary>A value read through the program's own connection (modPrv.cn).</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub ServisniProceduriSeIzvrsuvaatSamoSoPotvrda()
        ' a-truncatelog and a-site1sif run only with "D" (offered) typed; the code tables without a
        ' lookup list (Grad) get one.
        Dim Tekst As New List(Of String)
        Dim Potvrdi = Sub(e As Form)
                          Vnesi(e, "txtZapocni", "N")
                          Klikni(e, "cmdObrabotka")
                          Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                          Vnesi(e, "txtZapocni", "D")
                          Klikni(e, "cmdObrabotka")
                          Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                          Klikni(e, "cmdKraj")
                      End Sub
        Dim Lista As Object = Nothing
        Otvori(Of WTrgP.ObrTruncateLog)("operator", {"lozinka"}, "a-truncatelog", Sub(e) Potvrdi(e))
        Otvori(Of WTrgP.ObrPolniSite1Sif)("operator", {"lozinka"}, "a-site1sif",
            Sub(e)
                Potvrdi(e)
                Lista = Procitaj("SELECT sOpen FROM SITE1SIF WHERE KIME = 'GRAD'")
            End Sub)

        Assert.Equal({"", "Gotovo", "", "Gotovo"}, Tekst.ToArray())
        Assert.Contains("EXEC sp_tlk_Truncate_Log @Baza='wtrg'", Sql.Log())
        Assert.Equal("SELECT Sifra, Ime AS Ime_______________ FROM lkp_Grad", Lista)
    End Sub

    <Fact>
    Public Sub PodesuvanjetoSeZapisuvaVoKonfig()
        Dim Procitano As String = ""
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrKonfigIzm)("operator", {"lozinka"}, "a-konfigizm",
            Sub(e)
                ' The type offered (char) asks for a size.
                Vnesi(e, "txtPole", "imepret")
                Vnesi(e, "txtGolemina", "100")
                Vnesi(e, "txtVrednost", "Trgovija DOO")
                Vnesi(e, "txtAkcija", "D")
                Klikni(e, "cmdObrabotka")
                ' The field typed again shows the stored value.
                Vnesi(e, "txtPole", "imepret")
                Procitano = SqlStandIn.Kontrola(e, "txtVrednost").Text
                ' A setting Konfig has no column for is refused.
                Vnesi(e, "txtPole", "nemaTakvo")
                Vnesi(e, "txtGolemina", "1")
                Vnesi(e, "txtVrednost", "1")
                Vnesi(e, "txtAkcija", "D")
                Klikni(e, "cmdObrabotka")
                Procitano &= " " & SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_Konfig @Pole='imepret', @DataType='char', @Golemina='100', @Vrednost='''Trgovija DOO''', @Akcija='D'", Sql.Log())
        Assert.Equal("Trgovija DOO Neuspesno", Procitano)
        Assert.Contains(Poraki, Function(p) p.Contains("Invalid column name 'nemaTakvo'"))
    End Sub

    <Fact>
    Public Sub OgranicuvanjataNaDatumiVazatZaDokumentite()
        Dim Tekst As String = "", Greska As String = ""
        Otvori(Of WTrgP.ObrKonfDat)("operator", {"lozinka"}, "a-konfdat",
            Sub(e)
                VnesiDatum(e, "txtZatvoreno_Do", New Date(2025, 12, 31))
                Vnesi(e, "txtIdni_Denovi_Dok", "5")
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' A goods document of the closed year is refused from now on.
                Try
                    Procitaj("INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, Datum_dok) VALUES (1, 10, 901, '2025-12-30')")
                Catch ex As SqlClient.SqlException
                    Greska = ex.Message
                End Try
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_ZacuvajKonfDat @Delov_God=", Sql.Log())
        Assert.Contains("@Zatvoreno_Do='2025-12-31 00:00:00.000', @Idni_Denovi_Nal=0, @Idni_Denovi_Dok=5", Sql.Log())
        Assert.Equal("Uspesno", Tekst.Trim())
        Assert.Contains("CK_Dokr_Zatvoreno_Do", Greska)
    End Sub

    <Fact>
    Public Sub KonfiguracijataNaDatumiSeOtvoraBezPoraka()
        ' a-konfdat opened on an ordinary day shows the screen alone, with no box of its default date.
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrKonfDat)("operator", {"lozinka"}, "a-konfdat",
            Sub(e) Klikni(e, "cmdKraj"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub NalogotSePrenumeriraSoNegovitePromeni()
        Dim Smeni = Function(Od As String, Vo As String) Otvori(Of WTrgP.ObrSmeniBrNal)("operator", {"lozinka"}, "a-smenibrnal",
            Sub(e)
                Vnesi(e, "txtSifNal", "10")
                Vnesi(e, "txtBrNal", Od)
                Vnesi(e, "txtSifNalVo", "10")
                If Vo <> "" Then Vnesi(e, "txtBrNalVo", Vo)
                Klikni(e, "cmdObrabotka")
                Klikni(e, "cmdKraj")
            End Sub)

        ' No new number: the program asks for it.
        Dim Poraki As List(Of String) = Smeni("1", "")
        Assert.Empty(Smeni("1", "7"))
        Assert.Contains("EXEC sp_SmeniBrNal @Sifra_NalOd='10', @Sifra_NalVo='10', @BrOd='1', @BrVo='7'", Sql.Log())
        ' Journal 10/7 now has the postings: nothing more may move into it.
        Poraki.AddRange(Smeni("5", "7"))
        Assert.Equal({"Vnbrpref", "Navimastavki"}, Poraki.Select(Function(p) p.Split({" Vo red"}, StringSplitOptions.None)(0).Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub NeazuriraniteDokumentiSePrikazuvaat()
        Dim Redovi As Integer
        Otvori(Of WTrgP.PodgNeazDok)("operator", {"lozinka"}, "a-neazur_dok",
            Sub(e)
                Vnesi(e, "txtOrgEd", "1")
                Klikni(e, "cmdPrikazi")
                Redovi = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        ' Of unit 1's documents only the register's return 102/1 is in no journal and has an amount.
        Assert.Contains("EXEC sp_PreglNeazurDok @Sifra_OE=1, @KoiOE=NULL, @Sifra_Dok=NULL, @Sifra_Nal=NULL, @Datum_Od=NULL, @Datum_Do=NULL, @Sifra_Kup=NULL, @Toc200RazlNula='D'", Sql.Log())
        Assert.Equal(1, Redovi)
    End Sub

    <Fact>
    Public Sub MaterijalniotNalogSePrikazuvaSoStavkite()
        Dim Redovi As Integer
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.PodgPrMatNal)("operator", {"lozinka"}, "a-pregmatnal",
            Sub(e)
                ' No journal given: the program asks for its type and number.
                Klikni(e, "cmdPrikazi")
                Vnesi(e, "txtTipNal", "10")
                Vnesi(e, "txtBrNal", "2")
                Vnesi(e, "txtOrgEd", "1")
                Vnesi(e, "txtVlIz", "I")
                Klikni(e, "cmdPrikazi")
                Redovi = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vn sif br nalog"))
        Assert.Contains("EXEC sp_Pregled_MatNal @Sifra_Nal=10, @Broj_Nal=2, @Sifra_OE=1", Sql.Log())
        ' The invoice 10/1 posted in journal 10/2: its two items (sugar, juice).
        Assert.Equal(2, Redovi)
    End Sub

    <Fact>
    Public Sub SpecifikaciiNaNaloziteSoDokumentite()
        Dim Redovi As New List(Of Integer)
        Dim Kupuvaci As Integer
        Otvori(Of WTrgP.PodgSpecNal)("operator", {"lozinka"}, "a-specnal",
            Sub(e)
                ' Of 2026, typed as journal dates (the screen's default is 1 January of this year to
                ' today; unit 31's journal 10/3101 of 2031 is later).
                Kupuvaci = Convert.ToInt32(Procitaj("SELECT COUNT(*) FROM ANFINDOK WHERE Sifra_Nal = 10 AND Sifra_Za = '1' AND date(Datum_Nal) BETWEEN '2026-01-01' AND '2026-12-31'"))
                Vnesi(e, "txtTipKomint", "1")
                Vnesi(e, "txtTipNal", "10")
                VnesiDatum(e, "txtDatNalOd", New Date(2026, 1, 1))
                VnesiDatum(e, "txtDatNalDo", New Date(2026, 12, 31))
                Klikni(e, "cmdPrikazi")
                Redovi.Add(RedoviVoIzvestaj())
                Klikni(e, "cmdKraj")
            End Sub)
        Otvori(Of WTrgP.PodgSpecMatNal)("operator", {"lozinka"}, "a-specmatnal",
            Sub(e)
                Vnesi(e, "txtVlIz", "I")
                Vnesi(e, "txtTipNal", "10")
                Vnesi(e, "txtBrNalOd", "2")
                Vnesi(e, "txtBrNalDo", "2")
                ' Journals from 1.1.2026 (the screen's default is 1 January of this year).
                VnesiDatum(e, "txtDatNalOd", New Date(2026, 1, 1))
                Klikni(e, "cmdPrikazi")
                Redovi.Add(RedoviVoIzvestaj())
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_Specif_Nal @Sifra_Nal=10", Sql.Log())
        Assert.Contains("EXEC sp_SpecifMatNal @Sifra_Nal=10", Sql.Log())
        ' The buyers' financial documents in the journals of type 10 (buyer 000001's invoice F-100
        ' and payment among them); the goods invoice 10/1 out, in 10/2.
        Assert.True(Kupuvaci >= 2)
        Assert.Equal({Kupuvaci, 1}, Redovi.ToArray())
    End Sub

    <Fact>
    Public Sub FinansiskiotNalogSePrikazuvaSoDokumentite()
        Dim Redovi As Integer
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.PodgFinNal)("operator", {"lozinka"}, "a-nalog",
            Sub(e)
                ' No journal type: the program asks for it.
                Klikni(e, "cmdPrikazi")
                Vnesi(e, "txtTipNal", "10")
                Vnesi(e, "txtBrNal", "5")
                Klikni(e, "cmdPrikazi")
                Redovi = RedoviVoIzvestaj()
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena"))
        Assert.Contains("@Sifra_Za='', @Broj_Nal=5, @Sifra_OE=NULL, @DaliDev=NULL OUTPUT", Sql.Log())
        ' The count's surplus document 992/1 posted in journal 10/5.
        Assert.Equal(1, Redovi)
    End Sub

    <Fact>
    Public Sub DokumentotSeNaogaPoNadvoresniotBroj()
        Dim Najdeno As String = ""
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.PodgBarajDok)("operator", {"lozinka"}, "a-barajdok",
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "rbFin"), RadioButton).Checked = True
                ' Letters in the internal number: the program refuses them.
                Vnesi(e, "txtBIntBr", "x1")
                Klikni(e, "cmdPrik")
                Vnesi(e, "txtBIntBr", "")
                Vnesi(e, "txtExtBr", "F-100")
                Klikni(e, "cmdPrik")
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstStavDok")
                Najdeno = Lista.Pole("extbr", 1) & " " & Lista.Pole("dolzi", 1) & " " & Lista.Pole("extbr", 2)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vo Interen broj moze da se vnesuva samo broevi"))
        Assert.Contains("EXEC sp_BarajDok @Mat_Fin='F', @ExtBr='F-100'", Sql.Log())
        ' The buyer's invoice, alone.
        Assert.Equal("F-100 1180.00 ", Najdeno)
    End Sub

    <Fact>
    Public Sub VremetoZaCekanjeNaServerotSePostavuva()
        Dim Cekanje As New List(Of Integer)
        For Each Sekundi As String In {"5", "90"}
            Otvori(Of WTrgP.PromTekOpcii)("operator", {"lozinka"}, "a-tekopc",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtTimeOutIzv").Text = Sekundi
                    Klikni(e, "KopceDA")
                    ' The reports' commands wait this long (TekOpc.TimeOutStd).
                    Cekanje.Add(WTrgP.TekOpc.TimeOutStd())
                End Sub)
        Next

        ' Under 10 seconds is refused (the program only beeps), the setting stays.
        Assert.Equal({60, 90}, Cekanje.ToArray())
    End Sub

    <Fact>
    Public Sub ZatvoranjataSeOtvoraatIPovtornoSeZatvoraat()
        Dim Tekst As New List(Of String)
        ' a-finotv: the settlements the payment 803/1 made (500 of the invoice F-100) are undone.
        Dim Otvoranje = Sub(Obrabotka As Boolean) Otvori(Of WTrgP.ObrOtvFinZatv)("operator", {"lozinka"}, "a-finotv",
            Sub(e)
                If Obrabotka Then
                    ' No document given: the program asks for one.
                    Klikni(e, "cmdObrabotka")
                    Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                End If
                Vnesi(e, "txtOrgEd", "1")
                Vnesi(e, "txtSifDok", "803")
                Vnesi(e, "txtBrDok", "1")
                Tekst.Add(SqlStandIn.Kontrola(e, "lblZatvIzn").Text)
                If Obrabotka Then
                    Klikni(e, "cmdObrabotka")
                    Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                End If
                Klikni(e, "cmdKraj")
            End Sub)
        Otvoranje(True)
        Otvoranje(False)
        ' a-finzatv: the buyer's open items on account 1200, all marked up to today, are settled.
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrZatvFin)("operator", {"lozinka"}, "a-finzatv",
            Sub(e)
                ' The client's card asked for without a client: the program asks for one.
                Klikni(e, "cmdKart")
                Vnesi(e, "txtSifra_kup", "000001")
                Vnesi(e, "txtKto", "1200")
                Vnesi(e, "txtKupDob", "K")
                ' Unit 1's items: the buyer's documents of the other areas' units stay out.
                Vnesi(e, "txtSifOE", "1")
                Klikni(e, "cmdRaspr")
                Klikni(e, "cmdOznDoDat")
                Klikni(e, "cmdObrabotka")
                Klikni(e, "cmdKraj")
            End Sub)
        Otvoranje(False)

        Assert.Contains(Poraki, Function(p) p.Contains("Vnesete kupuvac"))
        Assert.Contains("EXEC sp_BrisiZatv", Sql.Log())
        Assert.Equal({"Vnesidok", "500.00", "Uspesno", ".00", "500.00"}, Tekst.Select(Function(t) t.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub KniziraniotDokumentSeIspravuva()
        Dim Tekst As New List(Of String)
        Otvori(Of WTrgP.ObrPromKnizDok)("operator", {"lozinka"}, "a-promkniz",
            Sub(e)
                Dim Dokument = Sub(Sifra_Dok As String)
                                   Vnesi(e, "txtOrgEd", "1")
                                   Vnesi(e, "txtSifDok", Sifra_Dok)
                                   Vnesi(e, "txtBrDok", "1")
                               End Sub
                ' The register's return 102/1 is in no journal: the program says so.
                Dokument("102")
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                ' The invoice 10/1, posted in journal 10/2, gets 15 days to pay.
                Dokument("10")
                Vnesi(e, "txtRok", "15")
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                Dokument("10")
                Tekst.Add(SqlStandIn.Kontrola(e, "txtRok").Text)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_IzmeniKnizenDok @Sifra_OE='1', @Sifra_Dok='10', @Broj_Dok='1'", Sql.Log())
        Assert.Equal({"Dokneazur", "Uspesno", "15"}, Tekst.Select(Function(t) t.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub ZbirnataFakturaSeOtvoraSoNejziniotDatum()
        Dim Datumi As New List(Of Date)
        Otvori(Of WTrgP.ObrPromKnizDok)("operator", {"lozinka"}, "a-promkniz",
            Sub(e)
                ' The collective invoice 95/145/1 of 20.4.2027, with 15 days to pay.
                Vnesi(e, "txtOrgEd", "95")
                Vnesi(e, "txtSifDok", "145")
                Vnesi(e, "txtBrDok", "1")
                Datumi.Add(CType(SqlStandIn.Kontrola(e, "txtDatum_dok"), WTrgP.DatumTextBox).Value)
                Datumi.Add(CType(SqlStandIn.Kontrola(e, "txtDatum_dosp"), WTrgP.DatumTextBox).Value)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Equal({New Date(2027, 4, 20), New Date(2027, 5, 5)}, Datumi.ToArray())
    End Sub

    <Fact>
    Public Sub LeviotMeniSeSkrivaIPovtornoSeVkluciva()
        Dim Sostojbi As New List(Of String)
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka") Else f.Close(),
            Sub(g)
                Dim Levo As Control = SqlStandIn.Kontrola(g, "pnlLevoPrv")
                For i As Integer = 0 To 2
                    If i > 0 Then WTrgP.MeniAktSite.MeniAkt("a-akt-levo", "", "", "", Nothing, Nothing)
                    Sostojbi.Add(Levo.Visible & " " & (Levo.Controls.Count > 0))
                Next
            End Sub))

        ' The left menu's panel goes with its entries, and comes back (empty until the next screen
        ' fills it).
        Assert.Equal({"True True", "False False", "True False"}, Sostojbi.ToArray())
    End Sub

    <Fact>
    Public Sub DozvoleniteGrupiArtikliNaGrupataOrganizacioniEdinici()
        Dim Redovi As New List(Of String)
        Dim Grupa = Sub(e As WTrgP.MaskDozvOrgArt) Vnesi(e, "txtSifGrOrg", "PL")
        ' Without Konfig's tip_dozvorgart the program refuses the screen.
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.MaskDozvOrgArt)("operator", {"lozinka"}, "a-dozvorgart", Sub(e) Redovi.Add("otvoreno"))
        ' The setting (by article groups) given through a-konfigizm; the next login reads it.
        Otvori(Of WTrgP.ObrKonfigIzm)("operator", {"lozinka"}, "a-konfigizm",
            Sub(e)
                Vnesi(e, "txtPole", "tip_dozvorgart")
                Vnesi(e, "txtGolemina", "10")
                Vnesi(e, "txtVrednost", "GR")
                Vnesi(e, "txtAkcija", "D")
                Klikni(e, "cmdObrabotka")
                Klikni(e, "cmdKraj")
            End Sub)
        Otvori(Of WTrgP.MaskDozvOrgArt)("operator", {"lozinka"}, "a-dozvorgart",
            Sub(e)
                ' The shops' group may work with group 002 (drinks) only.
                Grupa(e)
                Dim Lista As Object = SqlStandIn.Kontrola(e, "lstDozvOrgArt")
                Lista.Stavi("dozv", 2, "D")
                Klikni(e, "cmdPotv")
                Grupa(e)
                For i As Integer = 1 To 2
                    Redovi.Add(Lista.Pole("gr", i) & " " & Lista.Pole("dozv", i))
                Next
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Nedov ovlast"))
        Assert.Contains("EXEC SP_ZacuvajDozvOrgArt @Sif_GrOrg='PL', @Sifra_Gr='002'", Sql.Log())
        Assert.Equal({"001 N", "002 D"}, Redovi.ToArray())
    End Sub

    <Fact>
    Public Sub TekovniotBrojNaNalogotSeMenuva()
        Dim Tekst As String = "", Broj As String = "", Datum As Date
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrPromBrNal)("operator", {"lozinka"}, "a-prombrnal",
            Sub(e)
                ' Type 10's row: a journal not entered is refused, 10/5 is taken with its date.
                Vnesi(e, "txtBrNal", "9")
                Vnesi(e, "txtBrNal", "5")
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Klikni(e, "cmdKraj")
            End Sub)
        Otvori(Of WTrgP.ObrPromBrNal)("operator", {"lozinka"}, "a-prombrnal",
            Sub(e)
                Dim Lista As Object = SqlStandIn.Kontrola(e, "MojList")
                Broj = Lista.Pole("sifnal", 1) & "/" & Lista.Pole("brnal", 1)
                Datum = Lista.PoleDatum("datnal", 1)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("OVOJ NALOG NE POSTOI"))
        Assert.Contains("Vkupno vneseni promeni 1", Tekst)
        Assert.Equal("10/5", Broj)
        Assert.Equal(New Date(2025, 12, 31), Datum)
    End Sub

    <Fact>
    Public Sub KrajGoZatvoraProgramot()
        Dim Zatvoren As Boolean
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka") Else f.Close(),
            Sub(g)
                WTrgP.MeniAktSite.MeniAkt("a-kraj", "", "", "", Nothing, Nothing)
                Zatvoren = g.IsDisposed OrElse Not g.Visible
            End Sub))

        Assert.True(Zatvoren)
    End Sub

    <Fact>
    Public Sub KnizenjetoNaDokumentotSeOtvora()
        Dim Tekst As New List(Of String)
        Dim Nalog As Object = Nothing
        Otvori(Of WTrgP.ObrOtvKniz)("operator", {"lozinka"}, "a-otvkniz",
            Sub(e)
                ' No document: the program asks for one.
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                ' The goods receipt 20/1, posted in journal 10/1 (10/7 once renumbered).
                Vnesi(e, "txtOrgEd", "1")
                Vnesi(e, "txtSifDok", "20")
                Vnesi(e, "txtBrDokOd", "1")
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)(0))
                Nalog = Procitaj("SELECT Broj_nal FROM Dokr WHERE Sifra_oe = 1 AND Sifra_dok = 20 AND Broj_dok = 1")
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("SQL: UPDATE DOKR SET Broj_nal = NULL, VoRekap = NULL WHERE SIFRA_OE = 1 AND SIFRA_DOK = 20 AND BROJ_DOK = 1", Sql.Log())
        Assert.Equal({"Vnesidok", "Otvoren 1-20/1"}, Tekst.ToArray())
        Assert.Equal(DBNull.Value, Nalog)
    End Sub

    <Fact>
    Public Sub PromeniteNaLokacijataNaArtikliteSePrikazuvaat()
        Dim Redovi As New List(Of Integer)
        Otvori(Of WTrgP.PodgPreglLokProm)("operator", {"lozinka"}, "a-art_promlok",
            Sub(e)
                ' The changes to location B-02, then those of the articles 001001-001999 only.
                Vnesi(e, "txtLok", "B-02")
                Klikni(e, "cmdPrikazi")
                Redovi.Add(RedoviVoIzvestaj())
                Vnesi(e, "txtArtOd", "001001")
                Vnesi(e, "txtArtDo", "001999")
                Klikni(e, "cmdPrikazi")
                Redovi.Add(RedoviVoIzvestaj())
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains("EXEC sp_PreglKatLokProm @Datum_Od=NULL, @Datum_Do=NULL, @Sif_Art_Od='001001', @Sif_Art_Do='001999'", Sql.Log())
        ' The seeded moves of 001001 and 002001 to B-02; of them only 001001's in the range.
        Assert.Equal({2, 1}, Redovi.ToArray())
    End Sub

    <Fact>
    Public Sub ZaglavjetoNaOpomenataSeZacuvuvaIJaPokazuvaKarticata()
        Dim Procitano As New List(Of String)
        Dim Slika As Boolean
        Dim Kluc = Sub(e As Form)
                       ' The reminder (OP), for every unit and document type.
                       Dim Tip As CheckedListBox = CType(SqlStandIn.Kontrola(e, "lstTipObr"), CheckedListBox)
                       Tip.Focus()
                       Tip.SetItemChecked(9, True)
                       e.SelectNextControl(Tip, True, True, True, True)
                   End Sub
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.MaskIzmLogo)("operator", {"lozinka"}, "a-prom_logo",
            Sub(e)
                ' Two form types at once: the program takes only one.
                Dim Tip As CheckedListBox = CType(SqlStandIn.Kontrola(e, "lstTipObr"), CheckedListBox)
                Tip.Focus()
                Tip.SetItemChecked(0, True)
                Tip.SetItemChecked(2, True)
                e.SelectNextControl(Tip, True, True, True, True)
                Kluc(e)
                Vnesi(e, "txtImePret", "Trgovija DOOEL")
                ' The footer's texts are on a tab of their own.
                Dim Tab As Control = SqlStandIn.Kontrola(e, "txtText2")
                Do Until TypeOf Tab Is TabPage
                    Tab = Tab.Parent
                Loop
                CType(Tab.Parent, TabControl).SelectedTab = CType(Tab, TabPage)
                Vnesi(e, "txtText2", "Ve molime da go platite dolgot.")
                ' The logo the file dialog of btnBrowse would give: its bytes in the record.
                Using b As New Drawing.Bitmap(4, 4), ms As New MemoryStream()
                    b.Save(ms, Drawing.Imaging.ImageFormat.Bmp)
                    CType(GetType(WTrgP.MaskIzmLogo).GetField("_MoiIzmLogo", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), WTrgP.BazaIzmLogo).Picture = ms.ToArray()
                End Using
                Klikni(e, "cmdPotv")
                ' The screen starts anew; the same key brings the stored letterhead back.
                Kluc(e)
                Procitano.Add(SqlStandIn.Kontrola(e, "txtImePret").Text)
                Slika = CType(GetType(WTrgP.MaskIzmLogo).GetField("_picboxSave", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), PictureBox).Image IsNot Nothing
                Klikni(e, "cmdPonisti")
                Klikni(e, "cmdKraj")
            End Sub)
        ' The buyer's card prepares its reminder with the stored text (sp_NajdiLogo).
        Otvori(Of WTrgP.PodgKartIOS)("operator", {"lozinka"}, "a-kartkup",
            Sub(e)
                Procitano.Add(SqlStandIn.Kontrola(e, "txtTekstGore").Text)
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Eden tip obr"))
        Assert.Contains("EXEC SP_ZacuvajLogo @TipObr='OP', @Sifra_OE=0, @Sifra_Dok=0", Sql.Log())
        Assert.Equal({"Trgovija DOOEL", "Ve molime da go platite dolgot."}, Procitano.ToArray())
        Assert.True(Slika)
    End Sub

    <Fact>
    Public Sub DokumentotSeAzuriraVoTekovniotNalog()
        Dim Tekst As New List(Of String)
        Dim Nalog, Pobaruva As Object
        Dim Tekoven As Integer
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.obrKniz)("operator", {"lozinka"}, "a-azurdok",
            Sub(e)
                ' The shortages by count (991) have no account to post to: the program says so.
                Vnesi(e, "txtOrgEd", "1")
                Vnesi(e, "txtSifDok", "991")
                Klikni(e, "cmdObrabotka")
                ' Unit 2's receipt 20/2 of last year into the current journal of type 10, then the
                ' same once more.
                Tekoven = Convert.ToInt32(Procitaj("SELECT Broj_Nal FROM BrNal WHERE Sifra_Nal = 10"))
                Vnesi(e, "txtOrgEd", "2")
                Vnesi(e, "txtSifDok", "20")
                Vnesi(e, "txtBrDokOd", "2")
                VnesiDatum(e, "txtDatOd", New Date(2025, 1, 1))
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim())
                Klikni(e, "cmdObrabotka")
                Nalog = Procitaj("SELECT Sifra_nal * 100 + Broj_nal FROM Dokr WHERE Sifra_oe = 2 AND Sifra_dok = 20 AND Broj_dok = 2")
                Pobaruva = Procitaj("SELECT Pobaruva FROM ANFINDOK WHERE Sifra_OE = 2 AND Sifra_Dok = 20 AND Broj_Dok = 2 AND Kto = '2200' AND Sifra_Kup = '000002'")
                Klikni(e, "cmdKraj")
            End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Nedefktozatd"))
        ' Posted once: the second run finds it posted already.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.EndsWith("SQL: UPDATE DOKR SET Broj_nal = " & Tekoven & ", Sifra_Nal = 10 WHERE SIFRA_OE = 2 AND SIFRA_DOK = 20 AND BROJ_DOK = 2")))
        Assert.Equal({"A`urirano za dokument 2/20 - 1 dokumenti vo nalog 10/" & Tekoven}, Tekst.ToArray())
        ' Posted in that journal, its financial document owed to the supplier on account 2200.
        Assert.Equal(1000L + Tekoven, Convert.ToInt64(Nalog))
        Assert.Equal(1180D, Convert.ToDecimal(Pobaruva))
    End Sub
    <Fact>
    Public Sub FinansiskiteRazlikiSeKniziIOtvoraat()
        Dim Tekst As New List(Of String), Stavki As Object = Nothing, PoOtvoranje As Object = Nothing
        Dim Tekoven As Integer
        Dim Poraki As List(Of String) = Otvori(Of WTrgP.ObrKnizRazlFin)("operator", {"lozinka"}, "a-obr-kniz-razl-fin",
            Sub(e)
                ' Opening the differences of more than one month is refused with the program's message.
                VnesiDatum(e, "txtDatOd", New Date(2026, 11, 1))
                VnesiDatum(e, "txtDatDo", New Date(2026, 12, 31))
                Vnesi(e, "txtOrgEd", "2")
                Klikni(e, "cmdOtv")
                ' Unit 2's difference 2/5 (seed/92-uslovi.sql) into December's journal of type 10,
                ' then once more: nothing is left to post.
                VnesiDatum(e, "txtDatOd", New Date(2026, 12, 1))
                Tekoven = Convert.ToInt32(Procitaj("SELECT MAX(Broj_Nal) FROM Nalozi WHERE Sifra_Nal = 10 AND Datum_Nal LIKE '2026-12%'"))
                Vnesi(e, "txtBrNal", Tekoven.ToString())
                Klikni(e, "cmdObrabotka")
                Tekst.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim())
                Stavki = Procitaj("SELECT GROUP_CONCAT(Kto_Anal || ':' || Dolzi || '/' || Pobaruva || ':' || Sifra_Nal || '/' || Broj_Nal, ' ') FROM GStav WHERE Opis = '2/5'")
                Klikni(e, "cmdObrabotka")
                Tekst.Add(Convert.ToString(Procitaj("SELECT COUNT(*) FROM GStav WHERE Opis = '2/5'")))
                ' Opened again: its journal lines are taken out and it can be posted anew.
                Klikni(e, "cmdOtv")
                PoOtvoranje = Procitaj("SELECT COUNT(*) FROM GStav WHERE Opis = '2/5'")
                Klikni(e, "cmdKraj")
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("NE MOZE DA SE OTVARAAT RAZLIKI ZA POVEKE OD 1 MESEC"))
        Assert.Equal("A`urirano za org. 2 -  vo nalog 10/" & Tekoven, Tekst(0))
        Assert.Equal("6600:120/0:10/" & Tekoven & " 6690:0/120:10/" & Tekoven, Convert.ToString(Stavki))
        Assert.Equal("2", Tekst(1))
        Assert.Equal(0L, Convert.ToInt64(PoOtvoranje))
    End Sub

    <Fact>
    Public Sub BlagajnickiotIzvestajSeKniziVoGlavnataKniga()
        Dim Tekst As String = "", Povtorno As String = "", Stavki As Object = Nothing, Zatvoren As Object = Nothing
        ' The cash statement 31/1 (seed/30-finansii.sql) posted: the buyer's account credited, the
        ' goods account debited and the cash account 1020 with both sums; the statement is closed.
        ' The same once more: the statement is closed already (the program says so).
        ' The check of the posted statements (a-prov_knz_nal_blag), only those that do not agree:
        ' 31/1 before it is posted, none after.
        Dim Neslozeni = Function() As Integer
                            Dim Redovi As Integer
                            Otvori(Of WTrgP.PodgProvBlag)("operator", {"lozinka"}, "a-prov_knz_nal_blag",
                                Sub(p)
                                    Vnesi(p, "txtTipNal", "31")
                                    ' Journals from 1.1.2026 (the screen's default is 1 January of this year).
                                    VnesiDatum(p, "txtDatNalOd", New Date(2026, 1, 1))
                                    Stikliraj(p, "chNesloz")
                                    Klikni(p, "cmdPrikazi")
                                    Redovi = RedoviVoIzvestaj()
                                End Sub)
                            Return Redovi
                        End Function
        Dim Pred As Integer = Neslozeni()
        Otvori(Of WTrgP.ObrKnizBlag)("operator", {"lozinka"}, "a-knzblag",
            Sub(e)
                Vnesi(e, "txtSifNal", "31")
                Vnesi(e, "txtBrNal", "1")
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                Stavki = Procitaj("SELECT GROUP_CONCAT(Kto_Anal || ':' || Dolzi || '/' || Pobaruva, ' ') FROM (SELECT * FROM GStav WHERE Sifra_Nal = 31 AND Broj_Nal = 1 ORDER BY RbrNalog)")
                Zatvoren = Procitaj("SELECT Sts_Kniz FROM Nalozi WHERE Sifra_Nal = 31 AND Broj_Nal = 1")
                Klikni(e, "cmdObrabotka")
                Povtorno = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                Klikni(e, "cmdKraj")
            End Sub)
        Assert.StartsWith("Vneseni 3 stavki vo nalog 31/1", Tekst)
        Assert.Equal("1200:0/500 6600:200/0 1020:500/200", Convert.ToString(Stavki))
        Assert.Equal("D", Convert.ToString(Zatvoren))
        Assert.Equal("Proknal", Povtorno)
        Assert.Equal({1, 0}, {Pred, Neslozeni()})
    End Sub

    <Fact>
    Public Sub PrazenBlagajnickiIzvestajNeOstanuvaZafaten()
        Dim Prv As String = "", Vtor As String = ""
        ' The cash statement 30/1 (seed/30-finansii.sql) has no entries: the program says so, and
        ' the statement is not left held, so the same once more says the same, not that another
        ' station holds it.
        Otvori(Of WTrgP.ObrKnizBlag)("operator", {"lozinka"}, "a-knzblag",
            Sub(e)
                Vnesi(e, "txtSifNal", "30")
                Vnesi(e, "txtBrNal", "1")
                Klikni(e, "cmdObrabotka")
                Prv = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                Klikni(e, "cmdObrabotka")
                Vtor = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                Klikni(e, "cmdKraj")
            End Sub)
        Assert.Equal("NEMA NI EDEN DOKUMENT ZA A@URIRAWE.", Prv)
        Assert.Equal(Prv, Vtor)
    End Sub

    <Fact>
    Public Sub AvtomatskotoKontiranjeKniziUramnotezeniStavki()
        Dim Tekst As String = "", Stavki As Object = Nothing, Saldo As Object = Nothing
        Dim Tekoven As Integer
        ' The setting through a-konfigizm; the next login reads it.
        Dim Avtomatsko = Sub(Vrednost As String) Otvori(Of WTrgP.ObrKonfigIzm)("operator", {"lozinka"}, "a-konfigizm",
            Sub(e)
                Vnesi(e, "txtPole", "daliavtkont")
                Vnesi(e, "txtGolemina", "1")
                Vnesi(e, "txtVrednost", Vrednost)
                Vnesi(e, "txtAkcija", "D")
                Klikni(e, "cmdObrabotka")
                Klikni(e, "cmdKraj")
            End Sub)
        Avtomatsko("D")
        Try
            Otvori(Of WTrgP.obrKniz)("operator", {"lozinka"}, "a-azurdok",
                Sub(e)
                    ' Unit 2's receipt 20/3 (10 pieces at 100, VAT 18%) by the rules of group KNIZ.
                    Tekoven = Convert.ToInt32(Procitaj("SELECT Broj_Nal FROM BrNal WHERE Sifra_Nal = 10"))
                    Vnesi(e, "txtOrgEd", "2")
                    Vnesi(e, "txtSifDok", "20")
                    Vnesi(e, "txtBrDokOd", "3")
                    VnesiDatum(e, "txtDatOd", New Date(2025, 1, 1))
                    Klikni(e, "cmdObrabotka")
                    Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                    Dim Dok As String = "(SELECT DokrID FROM Dokr WHERE Sifra_oe = 2 AND Sifra_dok = 20 AND Broj_dok = 3)"
                    Stavki = Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva || ':' || g.Sifra_Nal || '/' || g.Broj_Nal AS r " &
                                      "FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID WHERE v.DokrID = " & Dok & " ORDER BY v.RbrNalog)")
                    Saldo = Procitaj("SELECT SUM(Dolzi - Pobaruva) FROM AvtVrski WHERE DokrID = " & Dok)
                    Klikni(e, "cmdKraj")
                End Sub)
        Finally
            Avtomatsko("N")
        End Try

        Assert.Equal("A`urirano za dokument 2/20 - 1 dokumenti vo nalog 10/" & Tekoven, Tekst)
        Assert.Contains("EXEC sp_IznPoTarPoDok @DokrID=", Sql.Log())
        ' Goods and input VAT owed, the supplier credited with the total, in the current journal.
        Assert.Equal(String.Format("6600:1000/0:10/{0} 1300:180/0:10/{0} 2200:0/1180:10/{0}", Tekoven), Convert.ToString(Stavki))
        Assert.Equal(0D, Convert.ToDecimal(Saldo))
    End Sub
    <Fact>
    Public Sub ZatvoranjetoVoDenariSeZacuvuva()
        ' Konfig DenZatv_Dev_Dozvoli D (a-konfigizm), a-finzatv: buyer 007801 on account 1200 in unit
        ' 78 (seed/99o-baza3.sql: invoice F-7801 of 1000, payment of 1000) with "domestic currency"
        ' checked, his items marked up to today and settled: the settlement is stored in denars, and
        ' the items listed again are closed.
        Dim Otvoreni As New List(Of String)
        Dim Konfig = Sub(Vrednost As String) Otvori(Of WTrgP.ObrKonfigIzm)("operator", {"lozinka"}, "a-konfigizm",
            Sub(e)
                Vnesi(e, "txtPole", "DenZatv_Dev_Dozvoli")
                Vnesi(e, "txtGolemina", "1")
                Vnesi(e, "txtVrednost", Vrednost)
                Vnesi(e, "txtAkcija", "D")
                Klikni(e, "cmdObrabotka")
                Klikni(e, "cmdKraj")
            End Sub)
        Konfig("D")
        Try
            Otvori(Of WTrgP.ObrZatvFin)("operator", {"lozinka"}, "a-finzatv",
                Sub(e)
                    Vnesi(e, "txtSifra_kup", "007801")
                    Vnesi(e, "txtKto", "1200")
                    Vnesi(e, "txtKupDob", "K")
                    Vnesi(e, "txtSifOE", "78")
                    CType(SqlStandIn.Kontrola(e, "chPrikDenarski"), CheckBox).Checked = True
                    Klikni(e, "cmdRaspr")
                    Klikni(e, "cmdOznDoDat")
                    Klikni(e, "cmdObrabotka")
                    Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(e, "MojList"), WTrgP.NasLstEd)
                    For r As Integer = 1 To l.BrojNaRedici
                        If l.Pole("oedokbroj", r).Trim() <> "" Then Otvoreni.Add(l.Pole("oedokbroj", r).Trim() & "=" & l.Pole("otviznos", r).Trim())
                    Next
                    Klikni(e, "cmdKraj")
                End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Equal({"78-801/7801=0", "78-803/7801=0"}, Otvoreni.ToArray())
        Assert.Contains("EXEC sp_ZacuvajZatDen @AnId1=7801, @AnId2=7802, @Iznos=1000", Sql.Log())
    End Sub
End Class
