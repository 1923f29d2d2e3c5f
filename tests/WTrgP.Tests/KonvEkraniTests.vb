Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' What the screens write and read back (seed 98zp-konv.sql), on this machine's culture
''' (the invariant one, month first): a compensation's document dates (a-komp_sost), a payment
''' order's amount with thousands (a-virman), the options of a-blok-komint beside its message box,
''' and a menu entry chosen while a screen is maximised.
''' </summary>
<Collection("WTrgP")>
Public Class KonvEkraniTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        If Tekst IsNot Nothing Then Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub KompenzacijaGoCuvaDatumotNaDokumentot()
        Sql.VoEkran(Of WTrgP.MaskKomp)(Poraki, SqlStandIn.Meni("a-komp_sost"),
            Sub(e)
                SqlStandIn.Kontrola(e, "txtBroj_Komp").Focus()
                Vnesi(e, "txtSifra_kup", "790001")
                Vnesi(e, "txtSifOE", "79")
                Klikni(e, "cmdRaspr")
                ' F8 saves from the proposal's first row, the invoice.
                GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.F8)})
            End Sub)
        Assert.Empty(Poraki)
        ' The invoice F-100 of 1 December 2026, the first row of the proposal.
        Assert.Contains("@Sifra_oe='79', @Sifra_dok='10', @Broj_dok='1', @Brojdok='F-100', @Datum_dok='2026-12-01 00:00:00.000'", Sql.Log())
    End Sub

    <Fact>
    Public Sub VirmanSoIznosNadIljadaSeCuvaSoIznosot()
        ' The installation's slip settings, as in FinansiiTests: thousands written with ",".
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-konv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Papka)
        File.WriteAllText(Path.Combine(Papka, "Pret.xml"), "<NewDataSet><Pret><DaliNalogodavac></DaliNalogodavac><Sifra>000001</Sifra><Mesto>Skopje</Mesto>" &
                          "<Stampac>Labeli</Stampac><DecSep>.</DecSep><ThouSep>,</ThouSep></Pret></NewDataSet>")
        File.WriteAllText(Path.Combine(Papka, "Virmani.xml"), "<NewDataSet>" & String.Concat(Enumerable.Repeat("<Virman><FontGolem>10</FontGolem>" &
                          "<FontLat>DejaVu Sans</FontLat><FontKir>DejaVu Sans</FontKir><SirinaVirman>52</SirinaVirman><VisinaVirman>25</VisinaVirman>" &
                          "<ImePrimX>10</ImePrimX><ImePrimY>10</ImePrimY><DenariX>30</DenariX><DenariY>20</DenariY></Virman>", 4)) & "</NewDataSet>")
        SqlStandIn.Postavi("PatekaVirmani", Papka & "/")
        Try
            Sql.VoEkran(Of WTrgP.PodgVirman)(Poraki, SqlStandIn.Meni("a-virman"),
                Sub(v)
                    Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                    Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabOsnoven"), TabPage)
                    Application.DoEvents()
                    ' An order of 000001 to 000002 for 1500, only saved.
                    Vnesi(v, "txtNalog", "1") : Vnesi(v, "txtPrimac", "2") : Vnesi(v, "txtIznos", "1500")
                    Vnesi(v, "txtCel", "Plakanje 79") : Vnesi(v, "txtSifra", "290")
                    CType(SqlStandIn.Kontrola(v, "chSamoSave"), CheckBox).Checked = True
                    Klikni(v, "cmdPrikazi")
                End Sub)
        Finally
            SqlStandIn.Postavi("PatekaVirmani", AppDomain.CurrentDomain.BaseDirectory)
            Directory.Delete(Papka, True)
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("@Sifra_Prim='000002', @Sifra_Ban_Prim='1',", Sql.Log())
        Assert.Contains("@Iznos=1500.00, @Cel='Plakanje 79'", Sql.Log())
    End Sub

    ''' <summary>
    ''' A mouse click at the middle of an option as the screen shows it: the click goes to the
    ''' topmost control the window finds at that spot, which checks the option only if it is the
    ''' option itself.
    ''' </summary>
    Private Shared Sub KlikniNaMesto(ByVal Ekran As Form, ByVal Ime As String)
        Dim Opcija As RadioButton = CType(SqlStandIn.Kontrola(Ekran, Ime), RadioButton)
        Dim Tocka As Point = Opcija.PointToScreen(New Point(Opcija.Width \ 2, Opcija.Height \ 2))
        Dim Pogodena As Control = Ekran
        Do
            Dim Dete As Control = Pogodena.GetChildAtPoint(Pogodena.PointToClient(Tocka))
            If Dete Is Nothing Then Exit Do
            Pogodena = Dete
        Loop
        If Pogodena Is Opcija Then Opcija.PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub KupuvacotSeBlokiraSoOpcijataPodPorakite()
        Sql.VoEkran(Of WTrgP.ObrBlok_1_Kom)(Poraki, SqlStandIn.Meni("a-blok-komint"),
            Sub(e)
                Vnesi(e, "txtSifraKup", "790001")
                KlikniNaMesto(e, "optBlokTrajno")
                Klikni(e, "cmdObrabotka")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Blokiraj_1_Komint @Sifra_Kup='790001', @MozeIsporaka='N'", Sql.Log())
    End Sub

    ''' <summary>The entry of the menu the main window shows (with a maximised screen, Mono's copy).</summary>
    Private Shared Function StavkaVoMeni(ByVal Meni As Menu, ByVal Tekst As String) As MenuItem
        For Each s As MenuItem In Meni.MenuItems
            If s.Text.Trim() = Tekst Then Return s
            Dim Vnatre As MenuItem = StavkaVoMeni(s, Tekst)
            If Vnatre IsNot Nothing Then Return Vnatre
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MeniSeBiraSoRasirenEkran()
        Dim Rasiren As Boolean = False, Otvoren As Boolean = False
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki,
            Sub()
                Dim g As WTrgP.mdiPrv = Application.OpenForms.OfType(Of WTrgP.mdiPrv)().Single()
                SqlStandIn.Meni("a-blok-komint")()
                Application.DoEvents()
                Dim Ekran As Form = g.MdiChildren.OfType(Of WTrgP.ObrBlok_1_Kom)().Single()
                Ekran.WindowState = FormWindowState.Maximized
                Application.DoEvents()
                Rasiren = Ekran.WindowState = FormWindowState.Maximized
                Dim Prikazano As Menu = CType(GetType(Form).GetProperty("ActiveMenu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(g, Nothing), Menu)
                StavkaVoMeni(Prikazano, WTrgP.MeniAktSite.MeniMapIme("a-kartart").Trim()).PerformClick()
                Application.DoEvents()
            End Sub,
            Sub(e) Otvoren = True)
        ' The entry opened its screen (a-kartart, the article's card) beside the maximised one.
        Assert.True(Rasiren)
        Assert.True(Otvoren)
        Assert.Empty(Poraki)
    End Sub

End Class
