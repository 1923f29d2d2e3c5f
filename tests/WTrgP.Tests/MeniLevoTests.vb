Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The left-menu screens in the seeded operator's menus (seed/99zz-meni.sql), the
''' currency documents of unit 86 in a-kursnirazl, the register's daily report (a-dnizv_maloprod)
''' and a sale on credit at the register (payment method 3 Kredit).
''' </summary>
<Collection("WTrgP")>
Public Class MeniLevoTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private Shared ReadOnly Fiskalen As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-meni-" & Process.GetCurrentProcess().Id & ".log")

    ''' <summary>The codes of the left menus that now stand in the operator's menus.</summary>
    Private Shared ReadOnly Levi() As String = ("a-gambal a-plan_pvosur a-potr_repro a-katpakuv a-mag_etiketi a-magstatus " &
        "a-magzapprerab a-pr_gambal a-gknal a-preglnalog a-kartanal a-kartsint a-brutobilans a-avtkont a-prod_akcii_promo " &
        "a-izvdepoz a-kartdepoz a-kart_kontr_pregl a-mes_sold a-prod_povreme").Split(" "c)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Environment.SetEnvironmentVariable("FISCPROJ_LOG", Fiskalen)
    End Sub

    Private Shared Function Pritisni(ByVal Pole As Control, ByVal Kopce As Keys, Optional ByVal Nastan As String = "OnKeyDown") As Boolean
        GetType(Control).GetMethod(Nastan, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Kopce)})
        Application.DoEvents()
        Return True
    End Function

    ''' <summary>Text typed into a field of the screen, key by key, then Enter.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String)
        Dim k As Control = SqlStandIn.Kontrola(Ekran, Pole)
        k.Text = Tekst
        For Each c As Char In Tekst
            Pritisni(k, CType(AscW(Char.ToUpperInvariant(c)), Keys))
        Next
        Pritisni(k, Keys.Enter)
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Waits (at most 20 s) until Uslov holds, letting the program run.</summary>
    Private Shared Sub Cekaj(ByVal Uslov As Func(Of Boolean))
        Dim Kraj As Date = Date.Now.AddSeconds(20)
        Do Until Uslov() OrElse Date.Now > Kraj
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Starts the program as the seeded operator and runs Akcija in its main window; the cashier's
    ''' login is answered, the windows Odgovor knows by Odgovor, every other window is written down
    ''' in Poraki and closed (report windows stay).
    ''' </summary>
    Private Sub VoProgram(ByVal Odgovor As Func(Of Form, Boolean), ByVal Akcija As Action(Of WTrgP.mdiPrv))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Videni As New List(Of Form)
                Using Tajmer As New Timer With {.Interval = 200}
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x) AndAlso Not TypeOf x Is WTrgP.IzvPreglOpst).ToList()
                                Videni.Add(f)
                                If TypeOf f Is WTrgP.KorNajavi Then
                                    SqlStandIn.VnesiNajava(f, "operator", "lozinka")
                                ElseIf Not Odgovor(f) Then
                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            Next
                        End Sub
                    Tajmer.Start()
                    Akcija(g)
                    For Each f As Form In g.MdiChildren
                        f.Dispose()
                    Next
                End Using
            End Sub))
    End Sub

    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>The menu items under Meni, at every depth.</summary>
    Private Shared Function SiteStavki(ByVal Meni As Menu) As List(Of WTrgP.MeniMdiOpcija)
        Dim Stavki As New List(Of WTrgP.MeniMdiOpcija)
        For Each m As MenuItem In Meni.MenuItems
            If TypeOf m Is WTrgP.MeniMdiOpcija Then Stavki.Add(CType(m, WTrgP.MeniMdiOpcija))
            Stavki.AddRange(SiteStavki(m))
        Next
        Return Stavki
    End Function

    ''' <summary>Pays the whole bill in the payment method of the row Redovi down from the first, then confirms.</summary>
    Private Shared Function Plati(ByVal Iznos As String, Optional ByVal Redovi As Integer = 0) As Func(Of Form, Boolean)
        Return Function(d)
                   If Not TypeOf d Is WTrgP.NorrelorNacKasaGrid Then Return False
                   For i As Integer = 1 To Redovi
                       Pritisni(SqlStandIn.Kontrola(d, "txtIznos"), Keys.Down)
                   Next
                   Vnesi(d, "txtIznos", Iznos)
                   Kopce(d, "btnPnlPotvrdi")
                   ' A window that refused the payment is closed, and nothing is sold.
                   If d.Visible Then d.Close()
                   Return True
               End Function
    End Function

    ''' <summary>Rings up an article and its quantity (and discount, once F9 has opened its column).</summary>
    Private Shared Sub Stavka(ByVal Kasa As WTrgP.MaskProd, ByVal Art As String, ByVal Kolic As String, Optional ByVal Popust As String = Nothing)
        Vnesi(Kasa, "txtSifArt", Art)
        Vnesi(Kasa, "txtKolic", Kolic)
        If Popust IsNot Nothing Then Vnesi(Kasa, "txtPopust", Popust)
        Pritisni(SqlStandIn.Kontrola(Kasa, "txtSerBr"), Keys.Enter)
    End Sub

    ''' <summary>The rows of the report window's page, cells joined by "|".</summary>
    Private Shared Function Redovi(ByVal Strana As Integer) As String()
        Cekaj(Function() Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any())
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Viewer.ShowNthPage(Strana)
        Dim Grid As DataGridView = Viewer.Controls.OfType(Of DataGridView)().Single()
        Return Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToArray()
    End Function

    <Fact>
    Public Sub LeviteMenijaStojatVoMenitoNaOperatorot()
        Dim Kodovi As New List(Of String), Ekrani As New List(Of String)
        VoProgram(Function(d) False,
            Sub(g)
                Dim Stavki As List(Of WTrgP.MeniMdiOpcija) = SiteStavki(g.Menu)
                Kodovi.AddRange(Stavki.Where(Function(m) m.Text.Trim() <> "").Select(Function(m) m.KodOpcija))
                ' The trial balance, chosen under Финансиско пословање as a user clicks it.
                Dim Bilans As MenuItem = Stavki.FirstOrDefault(Function(m) m.KodOpcija = "a-brutobilans")
                If Bilans Is Nothing Then Return
                Bilans.PerformClick()
                Application.DoEvents()
                Ekrani.AddRange(g.MdiChildren.Select(Function(f) f.GetType().Name))
            End Sub)

        Assert.Empty(Levi.Except(Kodovi))
        Assert.Contains("PodgBrutoBilans", Ekrani)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub KursniRazlikiGiNaogjaatDokumentiteVoEvraNaEdinica86()
        Dim Lista As New List(Of String)
        VoProgram(Function(d) False,
            Sub(g)
                Dim o As WTrgP.ObrKursniRazl = Otvori(Of WTrgP.ObrKursniRazl)(g, "a-kursnirazl")
                SqlStandIn.Kontrola(o, "txtSifVal").Focus() : SqlStandIn.Kontrola(o, "txtSifVal").Text = "978"
                SqlStandIn.Kontrola(o, "txtOrgEd").Focus() : SqlStandIn.Kontrola(o, "txtOrgEd").Text = "86"
                o.SelectNextControl(SqlStandIn.Kontrola(o, "txtOrgEd"), True, True, True, True)
                Kopce(o, "cmdPrik")
                Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(o, "lstStavki"), WTrgP.NasLstEd)
                For r As Integer = 1 To l.BrojNaRedici
                    If l.Pole("sifkup", r) <> "" Then Lista.Add(String.Join("|", {"sifkup", "kd", "kto", "sdev", "sden", "sdenkurs", "krsrazl"}.
                        Select(Function(k) Text.RegularExpressions.Regex.Replace(l.Pole(k, r), "\.0+$", ""))))
                Next
            End Sub)

        ' Buyer 008601: 32 EUR invoiced, 10 paid (1353 den. at 61.5); supplier 008602: 40 EUR owed.
        Assert.Contains("008601|K|1200|22|1353|1353|0", Lista)
        Assert.Contains("008602|D|2200|-40|-2460|-2460|0", Lista)
    End Sub

    <Fact>
    Public Sub DnevniotIzvestajGiPokazuvaZacuvaniteIznosi()
        Dim Smetki As String() = {}, Artikli As String() = {}
        VoProgram(Plati("200"),
            Sub(g)
                Dim k As WTrgP.MaskProd = Otvori(Of WTrgP.MaskProd)(g, "a-prod")
                ' F9 opens the discount column: 001001 × 2 at 57.75 with 5 %, 002001 × 1 at 88.50.
                Pritisni(SqlStandIn.Kontrola(k, "txtSifArt"), Keys.F9)
                Stavka(k, "001001", "2", "5")
                Stavka(k, "002001", "1", "0")
                Kopce(k, "cmdPotvPec")
                k.Dispose()
                Dim p As WTrgP.PodgMaloProd = Otvori(Of WTrgP.PodgMaloProd)(g, "a-dnizv_maloprod")
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Kopce(p, "cmdPrikazi")
                Smetki = Redovi(1)
                Artikli = Redovi(2)
                Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single().Close()
            End Sub)

        Assert.Empty(Poraki)
        ' The receipt as saved: 109.72 (109.725 rounded half to even) + 88.50.
        Assert.Contains("@Toc200=198.22", Sql.Log())
        Dim Iznos = Function(r As String) Decimal.Parse(r.Substring(r.LastIndexOf("|"c) + 1), Globalization.CultureInfo.InvariantCulture)
        Assert.Contains(Smetki, Function(r) r.StartsWith("1|100|Smetka maloprodazba|") AndAlso Iznos(r) = 198.22D)
        Assert.Contains(Artikli, Function(r) r.StartsWith("||||||||001001|Brasno T-400 1kg|kg|2|") AndAlso Iznos(r) = 109.72D)
    End Sub

    <Fact>
    Public Sub ProdazbaNaKreditGoOtvoraKreditot()
        Dim Ekrani As New List(Of String)
        ' The third method, Kredit, two rows down from cash.
        VoProgram(Plati("88.50", 2),
            Sub(g)
                Dim k As WTrgP.MaskProd = Otvori(Of WTrgP.MaskProd)(g, "a-prod")
                Stavka(k, "002001", "1")
                Kopce(k, "cmdPotvPec")
                Cekaj(Function() g.MdiChildren.OfType(Of WTrgP.MaskKredit)().Any())
                Ekrani.AddRange(g.MdiChildren.Select(Function(f) f.GetType().Name))
            End Sub)

        Assert.Contains("@Sifra_Nac='3', @Iznos=88.50,", Sql.Log())
        Assert.Contains("MaskKredit", Ekrani)
    End Sub
    ''' <summary>
    ''' A click into a field as Mono's X11 driver delivers it: the button press goes up to the screen
    ''' (WM_PARENTNOTIFY), then to the field itself.
    ''' </summary>
    Private Shared Sub Klikni(ByVal Pole As Control)
        Dim WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim Ekran As Form = Pole.FindForm()
        WndProc.Invoke(Ekran, {Message.Create(Ekran.Handle, &H210, New IntPtr(&H201), IntPtr.Zero)})
        WndProc.Invoke(Pole, {Message.Create(Pole.Handle, &H201, New IntPtr(1), New IntPtr(5 << 16 Or 5))})
        WndProc.Invoke(Pole, {Message.Create(Pole.Handle, &H202, IntPtr.Zero, New IntPtr(5 << 16 Or 5))})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The left panel shows the active screen's list. a-kumul_prod and a-brutobilans
    ''' open; a click into a-kumul_prod (behind) brings its list; closing it brings the list of
    ''' a-brutobilans, and closing that the tiles' own.
    ''' </summary>
    <Fact>
    Public Sub LeviotPanelGoSlediAktivniotEkran()
        Dim Listi As New List(Of String)
        VoProgram(Function(d) False,
            Sub(g)
                Dim Lista = Sub() Listi.Add(String.Join(" ", g.pnlLevoPrv.Controls.OfType(Of LinkLabel)().Select(Function(l) l.Name)))
                Dim Kumul As WTrgP.PodgKumulProd = Otvori(Of WTrgP.PodgKumulProd)(g, "a-kumul_prod")
                Dim Bilans As WTrgP.PodgBrutoBilans = Otvori(Of WTrgP.PodgBrutoBilans)(g, "a-brutobilans")
                Lista()
                Klikni(SqlStandIn.Kontrola(Kumul, "txtArtOd"))
                Lista()
                Kumul.Close()
                Application.DoEvents()
                Lista()
                Bilans.Close()
                Application.DoEvents()
                Lista()
            End Sub)

        Assert.Equal(4, Listi.Count)
        Assert.Contains("a-gknal", Listi(0))
        Assert.Contains("a-pregorg", Listi(1))
        Assert.DoesNotContain("a-gknal", Listi(1))
        Assert.Contains("a-gknal", Listi(2))
        Assert.Contains("a-tekzal", Listi(3))
        Assert.DoesNotContain("a-gknal", Listi(3))
    End Sub
End Class
