Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The foreign-currency documents (a-devkalk, a-devfri, a-devnar) and the management reports from their
''' menu entries against the SQL Server stand-in, typed as a user types them.
''' </summary>
<Collection("WTrgP")>
Public Class MenadzmentTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Stampac = Printer
    End Sub

    ' Logs in, opens the menu code and hands its screen of type T to Akcija. The program's own
    ' dialogs (MsgKraj, Izbor) are answered "Vo red"; every window that comes up is written down in
    ' Poraki, and message boxes are closed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            Poraki.Add(If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f), String.Join(" ", Natpisi(f))))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        Application.DoEvents()
                    End Try
                End Using
            End Sub)
        Assert.True(Glaven)
    End Sub

    ' The field that has the focus (inside the screen's containers).
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ' A control the screen keeps in one of its helpers (the item grid of a document).
    Private Shared Function Pole(ByVal Ekran As Object, ByVal ParamArray Pat() As String) As Control
        Return CType(Objekt(Ekran, Pat), Control)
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

    ' Keys as a user presses them: Tab moves on, Enter (or F-keys) reaches the field's KeyDown.
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Taster As Keys)
        If Taster = Keys.Tab Then
            Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Else
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Taster)})
        End If
        Application.DoEvents()
    End Sub

    ' The texts of the labels and text boxes of a window (the program's own dialogs).
    Private Shared Function Natpisi(ByVal c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is Label OrElse TypeOf k Is TextBox, {k.Text}, Natpisi(k)))
    End Function

    ' Types each value into the field that has the focus and presses Taster after it.
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Taster As Keys, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            Pritisni(Ekran, Taster)
        Next
    End Sub

    ' Opens document unit/type/number in the document screen as typed in its key fields.
    Private Shared Sub OtvoriDokument(ByVal Ekran As Form, ByVal Oe As String, ByVal Tip As String, ByVal Broj As String)
        SqlStandIn.Kontrola(Ekran, "txtSifra_oe").Focus()
        Vnesi(Ekran, Keys.Tab, Oe, Tip, Broj)
    End Sub

    ' Items typed into the document's grid: article, quantity and price of each, then Enter over the
    ' row's other columns until the next row's article code.
    Private Shared Sub VnesiStavki(ByVal Ekran As Form, ParamArray Stavki() As String)
        Dim Sifra As Control = Pole(Ekran, "MatStavki", "txtSifraArt")
        Sifra.Focus()
        For i As Integer = 0 To Stavki.Length - 1 Step 3
            Vnesi(Ekran, Keys.Enter, Stavki(i), Stavki(i + 1), Stavki(i + 2))
            For k As Integer = 1 To 10
                If Aktivna(Ekran) Is Sifra Then Exit For
                Pritisni(Ekran, Keys.Enter)
            Next
        Next
    End Sub

    ' A new document typed into a-matdok and saved: unit 1, the type, the number it proposes, the
    ' client and the items (article, quantity, price each). Returns the number.
    Private Function NovDokument(ByVal Tip As String, ByVal Komint As String, ParamArray Stavki() As String) As String
        Dim Broj As String = ""
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "1", Tip, Nothing)
                Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                Vnesi(e, Keys.Tab, Komint)
                VnesiStavki(e, Stavki)
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Return Broj
    End Function

    Private Shared Function Dokument(ByVal Ekran As Form) As WTrgP.BazaDokr
        Return CType(Objekt(Ekran, "MojDokr"), WTrgP.BazaDokr)
    End Function

    <Fact>
    Public Sub DeviznaKalkulacijaSeZacuvuvaIOtvora()
        Dim Broj As String = "", Otvorena As String = ""
        ' A new calculation of unit 2 (type 132 as the screen proposes, its next number): currency
        ' EUR by its name, its rate from the exchange list, 50 kg of 001001 at 0.60 EUR; saved and
        ' printed (one copy, on the tests' own printer: its default queue Labeli).
        Dim Pred As String() = Directory.GetFiles(Stampac.Spool, "d*")
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz", Nothing, Nothing, Nothing, "EUR")
                Broj = SqlStandIn.Kontrola(e, "txtBrKalk").Text
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001", "50", "0.6", Nothing)
                CType(SqlStandIn.Kontrola(e, "cmdPotvPec"), Button).PerformClick()
            End Sub)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_DajKursZaDatum @KojaVal='978'", Log)
        Assert.Contains("EXEC SP_ZacuvajDevKalk1 @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj & " OUTPUT", Log)
        Assert.Contains("@Opis='uvoz', @KojaVal='978', @Kurs=61.500000,", Log)
        ' The purchase price in denars is the currency price at the rate: 0.60 x 61.5 = 36.90.
        Assert.Contains("@Sifra_Art='001001', @Kolic=50, @DevCena=0.6,", Log)
        Assert.Contains("@Sifra_art='001001', @Kolic=50, @DokCena=36.9000,", Log)
        Assert.Contains("EXEC sp_MatStavkiOdDevKalk @Sifra_OE=2, @Broj_Kalk=" & Broj & ", @Sifra_Dok=132", Log)
        Dim Novi As String() = Directory.GetFiles(Stampac.Spool, "d*").Except(Pred).ToArray()
        Assert.True(Novi.Length = 1, "Printed jobs: " & Novi.Length & "; " & String.Join(" | ", Poraki))
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Novi(0)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Ispecateno As String = Gs.StandardOutput.ReadToEnd()
        Gs.WaitForExit()
        ' The printed calculation: its title and the item, 50 of 001001 at 0.60 EUR, 36.90 in denars.
        Assert.Contains("DEVIZNA KALKULACIJA", Ispecateno)
        Assert.Matches(" 001001 +50\.0000 +0\.6000 .* 36\.9000 ", Ispecateno)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                Dim k As WTrgP.BazaDevKalk = e.MojDevKalk
                Otvorena = k.Opis & " " & k.KojaVal & " " & k.Kurs.ToString("0.00") & " " & String.Join(",", k.MatDevStavki.Select(Function(st) st.StSifra_Art & "x" & st.StKolic.ToString("0") & "@" & st.StDevCena.ToString("0.00")))
            End Sub)
        Assert.Contains("EXEC sp_MatStavkiOdDevKalk @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj, Sql.Log())
        Assert.Equal("uvoz 978 61.50 001001x50@0.60", Otvorena)
    End Sub
    <Fact>
    Public Sub DeviznaFakturaSeZacuvuvaIOtvora()
        Dim Broj As String = "", Otvorena As String = ""
        ' A denar invoice type (10) is refused with the program's message; then a new currency
        ' invoice of unit 2, type 110, to buyer 000001 in EUR at the listed rate: 20 kg of 001001
        ' at 1.20 EUR.
        VoMaska(Of WTrgP.MaskDevFra)("a-devfri",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", "10")
                SqlStandIn.Kontrola(e, "txtSifDok").Focus()
                Vnesi(e, Keys.Tab, "110", Nothing, Nothing, "000001", Nothing, "EUR", Nothing, Nothing)
                Broj = SqlStandIn.Kontrola(e, "txtBrDevF").Text
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001", "20", "1.2", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Assert.Contains("Tipdoknesodv", Poraki)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajDevFra @Sifra_oe=2, @Sifra_Dok=110, @Broj_DevF=" & Broj & " OUTPUT", Log)
        Assert.Contains("@KojaVal='978', @Kurs=61.5", Log)
        Assert.Contains("@Sifra_kup='000001', @Kto='1210',", Log)
        Assert.Contains("@Sifra_Art='001001', @Kolic=20, @DevCena=1.2,", Log)
        Assert.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=2, @Sifra_dok=110, @Broj_Dok=" & Broj & " OUTPUT", Log)
        VoMaska(Of WTrgP.MaskDevFra)("a-devfri",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", "110", Broj, Nothing)
                Dim f As WTrgP.BazaDevFra = e.MojDevFra
                Otvorena = f.Sifra_Kup & " " & f.KojaVal & " " & f.Kurs.ToString("0.00") & " " & String.Join(",", f.MatDevFraStavki.Select(Function(st) st.StSifra_Art & "x" & st.StKolic.ToString("0") & "@" & st.StDevCena.ToString("0.00")))
            End Sub)
        Assert.Equal("000001 978 61.50 001001x20@1.20", Otvorena)
    End Sub
    <Fact>
    Public Sub DeviznaNarackaSeZacuvuvaIOtvora()
        Dim Broj As String = "", Otvorena As String = ""
        ' A denar order type (10) is refused with the program's message; then a new currency order
        ' of unit 2, type 60, from buyer 000001 in EUR: 5 kg of 001001 at 2.00 EUR.
        VoMaska(Of WTrgP.MaskDevNar)("a-devnar",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", "10")
                SqlStandIn.Kontrola(e, "txtSifOE").Focus()
                Vnesi(e, Keys.Tab, "2", "60", Nothing, Nothing, "000001", Nothing, "EUR", Nothing, Nothing)
                Broj = SqlStandIn.Kontrola(e, "txtBrDevF").Text
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001", "5", "2", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Assert.Contains(Poraki, Function(p) p.StartsWith("Tipot na naracka ne e devizen"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajDevNar @Sifra_oe=2, @Sifra_Nar=60, @Broj_DevN=" & Broj & " OUTPUT", Log)
        Assert.Contains("@KojaVal='978', @Kurs=61.5", Log)
        Assert.Contains("@Sifra_Art='001001', @Kolic=5, @DevCena=2,", Log)
        ' The order kept beside it has the denar price at the rate: 2.00 x 61.5 = 123.
        Assert.Contains("@Sifra_art='001001', @Kolic=5, @DokCena=123.000000,", Log)
        VoMaska(Of WTrgP.MaskDevNar)("a-devnar",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", "60", Broj, Nothing)
                Dim n As WTrgP.BazaDevNar = e.MojaDevNar
                Otvorena = n.Sifra_Kup & " " & n.KojaVal & " " & n.Kurs.ToString("0.00") & " " & String.Join(",", n.MatDevNarStavki.Select(Function(st) st.StSifra_Art & "x" & st.StKolic.ToString("0") & "@" & st.StDevCena.ToString("0.00")))
            End Sub)
        Assert.Equal("000001 978 61.50 001001x5@2.00", Otvorena)
    End Sub

    <Fact>
    Public Sub DeviznaFakturaSePecati()
        Dim Zaglavie As String = "", Redovi As String() = Nothing
        ' The currency invoice 94/110/1 (seed/94-menadzment.sql) printed on the screen from
        ' a-pec_dev_fra; first number 2, which unit 94 does not have (the program says so).
        VoMaska(Of WTrgP.PodgDevFra)("a-pec_dev_fra",
            Sub(p)
                Vnesi(p, Keys.Tab, "94", "110", "2")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtBrDok").Text = "1"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("DevCena").Value).ToString("0.00") & " " & CDec(r.Cells("DevIznos").Value).ToString("0.00"))
            End Sub)
        Assert.Contains("Nema dok", Poraki)
        Assert.Contains("EXEC sp_StavkiPoDevFDok @Sifra_OE=94, @Broj_DevF=1, @Sifra_Dok=110, @Sifra_Kup='000002'", Sql.Log())
        Assert.Equal({"002001 10 0.80 8.00", "002001 4 1.50 5.40"}, Redovi)
        ' The header: the type's title, the buyer, the salesman and the due date 30 days on.
        Assert.Contains("INVOICE", Zaglavie)
        Assert.Contains("Sales person: 71  Patnik Sever", Zaglavie)
        Assert.Contains("Due on: 15.10.2025", Zaglavie)
    End Sub

    <Fact>
    Public Sub DeviznaProfakturaSePecati()
        Dim Zaglavie As String = "", Redovi As String() = Nothing
        ' The currency order 94/60/1 (seed/94-menadzment.sql) printed as a pro-forma from
        ' a-pec_devprofakt: its lines in EUR, the buyer, the date and the rate.
        VoMaska(Of WTrgP.PodgDevFra)("a-pec_devprofakt",
            Sub(p)
                Vnesi(p, Keys.Tab, "94", "60", "1")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("DevIznos").Value).ToString("0.00"))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_StavkiPoDevNar @Sifra_OE=94, @Broj_DevN=1, @Sifra_Nar=60", Sql.Log())
        Assert.Equal({"002001 5 10.00"}, Redovi)
        Assert.Contains("Date: 10/09/2025", Zaglavie)
        Assert.Contains("1 EUR = 61.5000 DEN", Zaglavie)
        Assert.Contains("Contact person: 71  Patnik Sever", Zaglavie)
    End Sub

    <Fact>
    Public Sub DeviznaKalkulacijaSePecati()
        Dim Zaglavie As String = "", Redovi As String() = Nothing
        ' The currency calculation 94/132/1 (seed/94-menadzment.sql) printed from a-pr_dev_kalk:
        ' first number 2, which unit 94 does not have (the program says so); the items are the
        ' report's second page.
        VoMaska(Of WTrgP.PodgFraKalk)("a-pr_dev_kalk",
            Sub(p)
                Vnesi(p, Keys.Tab, "94", "132", "2")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtBrDok").Text = "1"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last().Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Viewer.ShowNthPage(2)
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("DevCena").Value).ToString("0.00") & " " & CDec(r.Cells("iznos").Value).ToString("0.00"))
            End Sub)
        Assert.Contains(Poraki, Function(p) p.StartsWith("NE POSTOI DEVIZNA KALKULACIJA ZA"))
        Assert.StartsWith("DEVIZNA KALKULACIJA", Zaglavie)
        Assert.Equal({"002001 10 0.80 8.00"}, Redovi)
    End Sub

    ' The report window the screen opened (closed after reading): the header and parameters the
    ' viewer shows, and its rows, each as Red gives it.
    Private Shared Function Izvestaj(ByRef Zaglavie As String, ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Zaglavie = String.Join(vbLf, Viewer.Controls.OfType(Of Label)().Select(Function(l) l.Text))
        Dim Redovi As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub ProdazbataPoPatnikIKupuvacGiPokazuvaZacuvaniteFakturi()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' Sales to trade of unit 94: first without a salesman (the program asks for one), then of
        ' salesman 71 over all dates, whose one invoice sold client 000002 10 l of 002001 at 50.
        VoMaska(Of WTrgP.PodgManRep)("a-man_SalesToTrade",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "94"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                SqlStandIn.Kontrola(p, "txtPat").Focus()
                Vnesi(p, Keys.Tab, "71")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("Iznos").Value).ToString("0.00"))
            End Sub)
        Assert.Contains("Vn par", Poraki)
        Assert.Contains("EXEC sp_ProdPoPatnik @Sifra_OE=94,", Sql.Log())
        Assert.Equal({"000002 002001 10 500.00"}, Redovi)
        ' The top customers of unit 94 (a-man_TopCustRep, the same screen): one buyer, 500.00.
        VoMaska(Of WTrgP.PodgManRep)("a-man_TopCustRep",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "94"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Kup").Value & " " & CDec(r.Cells("Iznos").Value).ToString("0.00"))
            End Sub)
        ' Unit 94 also holds the December 2026 invoices of seed/99i-bazaak2.sql (client 009401, articles 94xxxx).
        Assert.Equal({"000002 500.00"}, Redovi.Where(Function(r) Not r.StartsWith("009401")).ToArray())
    End Sub

    <Fact>
    Public Sub CallSheetNaKupuvacotGoPokazuvaKupenoto()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' Unit 94, first without a client (the program asks for one), then client 000002 over all
        ' dates: the unit's one invoice sold it 10 l of 002001 at 50 through salesman 71.
        VoMaska(Of WTrgP.PodgManRep)("a-man_CallSheet",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "94"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtKup").Focus()
                Vnesi(p, Keys.Tab, "000002")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("Iznos").Value).ToString("0.00") & " " & r.Cells("PoslDatum").Value)
            End Sub)
        Assert.Equal({"Vn komint"}, Poraki)
        Assert.Contains("EXEC sp_ProdPo_Komint_Obj @Sifra_Obj=NULL, @Sifra_Kup='000002'", Sql.Log())
        Assert.Equal({"002001 10 500.00 2025-09-15"}, Redovi)
        ' The header names the client, its salesman and its address.
        Assert.Contains("000002 Dobavuvac", Zaglavie)
        Assert.Contains("Patnik Sever", Zaglavie)
    End Sub

    <Fact>
    Public Sub ProdazbaPoPeriodPoArtikliOdZacuvaniteFakturi()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' a-izvestai_pp, sales in a period (a-prod_period) of unit 94 over all dates: its one
        ' invoice, 10 l of 002001 at 50 with 5 % tax.
        VoMaska(Of WTrgP.PodgProdArt)("a-prod_period",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "94"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " " & CDec(r.Cells("Iznos").Value).ToString("0.00") & " " & CDec(r.Cells("IznosSoDanok").Value).ToString("0.00"))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ProdPoArt @Sifra_OE=94,", Sql.Log())
        ' Unit 94 also holds the December 2026 invoices of seed/99i-bazaak2.sql (client 009401, articles 94xxxx).
        Assert.Equal({"002001 10 500.00 525.00"}, Redovi.Where(Function(r) Not r.StartsWith("94")).ToArray())
    End Sub

    <Fact>
    Public Sub SostavNaGotoviJadenjaOdZacuvaniteNormativi()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' a-kafana, composition of ready meals (a-pr_sostav) of article 003001: its stored bill,
        ' 0.4 of flour 001001 and 0.02 of sugar 001002 for one piece.
        VoMaska(Of WTrgP.PodgPrSostav)("a-pr_sostav",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtArtOd").Focus()
                Vnesi(p, Keys.Tab, "003001")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & r.Cells("Sifra_Sur").Value & " " & CDec(r.Cells("Ima_Kolic").Value).ToString("0.00") & " " & CDec(r.Cells("Cena").Value).ToString("0.00") & " " & CDec(r.Cells("Vrednost").Value).ToString("0.00"))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PregledSostavGSostav @Sifra_Oe=NULL, @Artikal_Od='003001', @Artikal_Do='003001'", Sql.Log())
        Assert.Equal({"003001 001001 0.40 38.50 15.40", "003001 001002 0.02 45.00 0.90"}, Redovi)
    End Sub

    <Fact>
    Public Sub PregledNaPodelbiNaKomintentiIArtikli()
        Dim Zaglavie As String = "", Tipovi() As String = Nothing, Oznaki() As String = Nothing
        ' The review of client-type groups (a-pregtipkup under a-pregl_podkom) and of the articles'
        ' second marks (a-pod_art2 under a-pregl_podart): each stored code with its name.
        For Each Kod As String In {"a-pregtipkup", "a-pod_art2"}
            VoMaska(Of WTrgP.PodgBezParam)(Kod,
                Sub(p)
                    CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Dim Redovi As String() = Izvestaj(Zaglavie, Function(r) r.Cells(0).Value & " " & r.Cells(1).Value)
                    If Kod = "a-pregtipkup" Then Tipovi = Redovi Else Oznaki = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        ' The retail type and the management reports' T51 (seed/98m-stt.sql); G97 is seed/99k-izvmater3.sql's,
        ' T16 seed/99zz-param1.sql's, T34 seed/99zz-param17.sql's.
        Assert.Equal({"M Maloprodazba", "T51 Trgovija 51"}, Tipovi.Where(Function(r) Not r.StartsWith("G97") AndAlso Not r.StartsWith("T16") AndAlso Not r.StartsWith("T34")).ToArray())
        Assert.Equal({"1 Domasno"}, Oznaki)
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='Drugo2", Sql.Log())
    End Sub

    <Fact>
    Public Sub OznakataNaDeklaracijataSeProveruvaVoDeviznaNaracka()
        Dim Oznaki As New List(Of String), Deklaracija As String = ""
        ' With Konfig dalideklart D (a-konfigizm), a-devnar's items take the article's declaration
        ' mark: a new currency order of unit 2, type 60, buyer 000001 in EUR, 5 kg of cheese 920002
        ' at 2.00 EUR; the mark X92 is not one of its declarations (the program's message), A92 is.
        Dim Konfig = Sub(Vrednost As String)
                         VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "dalideklart"}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     SqlStandIn.Kontrola(k, p(0)).Focus()
                                     Vnesi(k, Keys.Tab, p(1))
                                 Next
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            VoMaska(Of WTrgP.MaskDevNar)("a-devnar",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifOE").Focus()
                    Vnesi(e, Keys.Tab, "2", "60", Nothing, Nothing, "000001", Nothing, "EUR", Nothing, Nothing)
                    Dim Ozn As Control = CType(Objekt(e, "txtOzn"), Control)
                    SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                    Vnesi(e, Keys.Enter, "920002", "5", "2")
                    For Each Oznaka As String In {"X92", "A92"}
                        For k As Integer = 1 To 10
                            If Aktivna(e) Is Ozn Then Exit For
                            Pritisni(e, Keys.Enter)
                        Next
                        Vnesi(e, Keys.Enter, Oznaka)
                        Oznaki.Add(Oznaka & ":" & Poraki.Count)
                    Next
                    Dim d As WTrgP.BazaDeklArt = e.MojaBazaDeklArt
                    Deklaracija = d.DeklTekst & "|" & String.Join(",", d.Ozn_Elem) & "|" & String.Join(",", d.StavkiKup.Select(Function(k) k.Sifra_Kup))
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Equal({"X92:1", "A92:1"}, Oznaki.ToArray())
        Assert.Equal("Sirenje od kravjo mleko, 45% maslenost|MK-92,EU-92|000001", Deklaracija)
        Assert.Contains("EXEC sp_PodigniDeklArt @Sifra_Art='920002', @Ozn='X92'", Sql.Log())
        Assert.Contains("EXEC sp_PodigniKupZaDeklArt @Sifra_Art='920002', @Ozn='A92'", Sql.Log())
        Assert.Contains("@Sifra_Art='920002', @Kolic=5, @DevCena=2,", Sql.Log())
        Assert.Contains("@Ozn_Dekl='A92'", Sql.Log())
        ' The program's message on X92, then its question on saving (answered yes).
        Assert.Equal({"Gresna dev ozn", "Presm kol tez"}, Poraki.Select(Function(p) p.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub CarinskiteBroeviNaKalkulacijataSeCuvaatMenuvaatIBrisat()
        Dim Broj As String = "", Procitano As New List(Of String)
        ' a-devkalk, unit 2: a new calculation (50 kg of 001001 at 0.60 EUR) with customs tariff
        ' number 2201100000 at taxes 5 and 18 on its tab "m-carb", saved; opened again it shows the
        ' number and is saved again (its rows stored anew); then the calculation is deleted.
        Dim Naimenuvanja = Function(e As WTrgP.MaskDevKalk) String.Join(",", e.MojDevKalk.DevNaim.Select(Function(n) n.CarBroj & " " & n.Ime & " " & n.Danok1.ToString("0.##") & "/" & n.Danok2.ToString("0.##")))
        Dim Tab = Sub(e As WTrgP.MaskDevKalk)
                      Dim Strana = CType(Objekt(e, "MojTabCN"), TabPage)
                      CType(Strana.Parent, TabControl).SelectedTab = Strana
                      Application.DoEvents()
                  End Sub
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz", Nothing, Nothing, Nothing, "EUR")
                Broj = SqlStandIn.Kontrola(e, "txtBrKalk").Text
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001", "50", "0.6", Nothing)
                Tab(e)
                CType(Objekt(e, "txtCarBr"), Control).Focus()
                Vnesi(e, Keys.Enter, "2201100000", "5", "18")
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                Procitano.Add(Naimenuvanja(e))
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                Procitano.Add(Naimenuvanja(e))
                CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                Procitano.Add(Naimenuvanja(e))
            End Sub)
        ' Only the program's own questions (change? keep the prices? delete?), answered yes.
        Assert.Equal({"Prodolzi izm", "Prifati ceni izm  Da stanat tek", "Prodolzi izm", "Dali moze bris", "Ponisti vns"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"2201100000 Mineralna voda 5/18", "2201100000 Mineralna voda 5/18", ""}, Procitano.ToArray())
        Assert.Contains("EXEC SP_IzmeniDevKalk @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj, Sql.Log())
        Assert.Contains("EXEC sp_BrisiDevNaim @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj, Sql.Log())
        Assert.Contains("EXEC SP_BrisiDevKalk @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj, Sql.Log())
    End Sub

    ' Sets a Konfig column as a-konfigizm does, field by field: a column that has a value hides
    ' the type and size fields, so the value's field no longer follows the name's.
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
            Sub(k)
                For Each p As String() In {({"txtPole", Pole}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                    SqlStandIn.Kontrola(k, p(0)).Focus()
                    Vnesi(k, Keys.Tab, p(1))
                Next
                CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub DeviznaFakturaOdRabotenNalogIOdListataNaFakturi()
        Dim Objekti As String = Nothing, OdNalog As String = Nothing, Lista As String() = Nothing, Otvorena As String = Nothing
        ' With Konfig PrevzOdRabNVoDF D and daliboivel D (a-konfigizm), a-devfri: a new invoice of unit
        ' 92, type 110 to buyer 920002 lists the buyer's objects; its button cmd-odrabnal takes what
        ' work order 92/1 made (12 kg of butter 920004); saved. F12 on the number lists the unit's
        ' invoices, newest first; the older one picked (92/110/1) opens with its item's lot: colour 92
        ' Crvena 92, size 921 Golema 92.
        Konfig("PrevzOdRabNVoDF", "D") : Konfig("daliboivel", "D")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim e = CType(WTrgP.MeniAktSite.MeniAkt("a-devfri", "", "", "", Nothing, Nothing), WTrgP.MaskDevFra)
                    SqlStandIn.Kontrola(e, "txtSifOE").Focus()
                    Vnesi(e, Keys.Tab, "92", "110", Nothing, Nothing, "920002")
                    Objekti = String.Join(",", CType(SqlStandIn.Kontrola(e, "lstObj"), ComboBox).Items.Cast(Of WTrgP.OpstSifrovnik)().Select(Function(o) o.Sifra.Trim()))
                    SqlStandIn.Kontrola(e, "txtSifVal").Focus()
                    Vnesi(e, Keys.Tab, "EUR", Nothing)
                    CType(SqlStandIn.Kontrola(e, "cmdPrevzRabN"), Button).PerformClick()
                    Application.DoEvents()
                    OdNalog = String.Join(",", e.MojDevFra.MatDevFraStavki.Select(Function(st) st.StSifra_Art & "x" & st.StKolic.ToString("0")))
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                    Application.DoEvents()
                    SqlStandIn.Kontrola(e, "txtSifOE").Focus()
                    Vnesi(e, Keys.Tab, "92", "110")
                    Pritisni(e, Keys.F12)
                    Pritisni(e, Keys.Tab)
                    Dim f As WTrgP.BazaDevFra = e.MojDevFra
                    Otvorena = f.Sifra_Kup & " " & String.Join(",", f.MatDevFraStavki.Select(Function(st) st.StSifra_Art & "x" & st.StKolic.ToString("0") & " " & st.STSifBoja & " " & st.STimeBoja & "/" & st.STSifVelic & " " & st.StImeVelic))
                    e.Close()
                End Sub,
                Sub(d)
                    If TypeOf d Is WTrgP.Izbor Then
                        ' The work order's unit and number.
                        Dim Polinja As New List(Of Control)
                        Dim Sobiraj As Action(Of Control) = Sub(c)
                                                                 If TypeOf c Is TextBox Then Polinja.Add(c)
                                                                 For Each v As Control In c.Controls : Sobiraj(v) : Next
                                                             End Sub
                        Sobiraj(d)
                        Polinja(0).Text = "92"
                        Polinja(1).Text = "1"
                        d.DialogResult = DialogResult.Yes
                    ElseIf TypeOf d Is WTrgP.frmMatic Then
                        Dim l = CType(SqlStandIn.Kontrola(d, "lsvMatic"), WTrgP.NasLstEd)
                        Lista = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("ImeKup", r).Trim() & "|" & l.Pole("Broj_nar", r).Trim()).Where(Function(t) t <> "|").ToArray()
                        l.OdiNaRedicaKolona(Array.IndexOf(Lista, "Kupuvac 92|1") + 1, "NarID")
                        l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
                    ElseIf TypeOf d Is WTrgP.MsgKraj Then
                        CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                    ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                        Poraki.Add(SqlStandIn.TekstNaPoraka(d))
                    End If
                End Sub)
        Finally
            Konfig("PrevzOdRabNVoDF", "N") : Konfig("daliboivel", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal("1,2", Objekti)
        Assert.Equal("920004x12", OdNalog)
        Assert.Equal({"Kupuvac 92|2", "Kupuvac 92|1"}, Lista)
        Assert.Equal("920002 920004x3 92 Crvena 92/921 Golema 92", Otvorena)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ArtGotovVkPoRabNal @Sifra_OERab='92', @Broj_RabN='1'", Log)
        Assert.Contains("@Sifra_Art='920004', @Kolic=12,", Log)
        Assert.Contains("EXEC sp_MatStavkiOdDevFra_Mag @DevFraID=", Log)
    End Sub
    <Fact>
    Public Sub CarinskiteStavkiNaKalkulacijataSeCuvaatIOtvoraat()
        ' a-devkalk, unit 2: a new calculation (50 kg of 001001 at 0.60 EUR) with its customs
        ' document on the tab "m-cardok" (supplier 000002's 802 on 2200, 1500) and the customs
        ' lines under it, duty 1000 and forwarding 500; saved (F8) and opened again: the customs tab
        ' shows both lines.
        Dim Broj As String = "", Stavki As New List(Of String)
        Dim Carina = Function(e As WTrgP.MaskDevKalk) As WTrgP.MaskTabFinDok
                         Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(e, "MojTabCel"), TabControl)
                         Dim c As WTrgP.MaskTabFinDok = Tabovi.TabPages.OfType(Of WTrgP.MaskTabFinDok)().First(Function(t) t.PodTip = "C")
                         Tabovi.SelectedTab = c
                         Application.DoEvents()
                         Return c
                     End Function
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz so carina", Nothing, Nothing, Nothing, "EUR")
                Broj = SqlStandIn.Kontrola(e, "txtBrKalk").Text
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001", "50", "0.6", Nothing)
                Dim c As WTrgP.MaskTabFinDok = Carina(e)
                For Each p As String() In {({"txtSifOE", "2"}), ({"txtSifDok", "802"}), ({"txtBrDok", Nothing}), ({"txtSifKom", "2"}), ({"txtExtBrDok", "C-78"}),
                                            ({"txtIznos", "1500"}), ({"txtKto", "2200"}), ({"txtOpis", "Carina 78"})}
                    Dim k As Control = Pole(c, p(0))
                    k.Focus()
                    Application.DoEvents()
                    If p(1) IsNot Nothing Then k.Text = p(1)
                    c.SelectNextControl(k, True, True, True, True)
                    Application.DoEvents()
                Next
                Dim l As WTrgP.NasLstEd = CType(Pole(c, "lstStavki"), WTrgP.NasLstEd)
                l.OdiNaRedicaKolona(1, "opis")
                Application.DoEvents()
                Vnesi(e, Keys.Enter, "Carinska dajbina", "1000", "Spedicija", "500")
                ' F8 clicked: the focus leaves the customs tab, which takes its lines.
                SqlStandIn.Kontrola(e, "cmdPotv").Focus()
                Application.DoEvents()
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                Dim l As WTrgP.NasLstEd = CType(Pole(Carina(e), "lstStavki"), WTrgP.NasLstEd)
                For r As Integer = 1 To l.BrojNaRedici
                    If l.Pole("opis", r).Trim() <> "" Then Stavki.Add(l.Pole("opis", r).Trim() & "=" & l.Pole("iznos", r).Trim())
                Next
            End Sub)
        Assert.Equal({"Carinska dajbina=1000.00", "Spedicija=500.00"}, Stavki.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("@opis='Spedicija', @Iznos=500", Log)
    End Sub
    <Fact>
    Public Sub KalkulacijataGiCuvaBojataIGoleminataNaStavkite()
        ' Konfig daliboivel D (a-konfigizm), a-devkalk, unit 2: a new calculation with 50 of 001001
        ' at 0.60 EUR in colour 78 and size 781 (seed/99o-baza3.sql), saved (F8) and opened again:
        ' the item comes back with its colour's and size's names.
        Dim Broj As String = "", Stavki As New List(Of String)
        Konfig("daliboivel", "D")
        Try
            VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
                Sub(e)
                    Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz boi", Nothing, Nothing, Nothing, "EUR")
                    Broj = SqlStandIn.Kontrola(e, "txtBrKalk").Text
                    SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                    Vnesi(e, Keys.Enter, "1001", "78", "781", "50", "0.6", Nothing)
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
            VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
                Sub(e)
                    Vnesi(e, Keys.Tab, "2", Nothing, Broj, Nothing)
                    Dim l As WTrgP.NasLstEd = CType(Pole(e, "lstStavki"), WTrgP.NasLstEd)
                    For r As Integer = 1 To l.BrojNaRedici
                        If l.Pole("sifart", r).Trim() <> "" Then Stavki.Add(String.Join("|", {"sifart", "boja", "imeboja", "vel", "imevel", "kolic"}.Select(Function(k) l.Pole(k, r).Trim())))
                    Next
                End Sub)
        Finally
            Konfig("daliboivel", "N")
        End Try
        Assert.Equal({"001001|78|Sina 78|781|Mala 78|50"}, Stavki.ToArray())
        Assert.Contains("EXEC sp_MatStavkiOdDevKalk_Mag @Sifra_oe=2, @Sifra_Dok='132', @Broj_Kalk=" & Broj, Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalizaNaCeniDavaProdaznaCenaOdMarzata()
        Dim Cena As String = "", Analiza As String = ""
        ' With Konfig auto_devkalk_sysceni D (read as the screen opens) and def_proc_marza 25, a-devkalk,
        ' unit 7: a new calculation in EUR, 10 kg of coffee 070002 (no sale price) at 1.00 EUR; its button
        ' m-analiza shows the items with the default margin 25 %, and the new sale price 61.50 x 1.25 x
        ' 1.18 = 90.71 is put on the item, rounded, and kept as the article's price (both answered yes).
        Izvrsi("UPDATE Konfig SET auto_devkalk_sysceni = 'D', def_proc_marza = 25")
        Try
            VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
                Sub(e)
                    Vnesi(e, Keys.Tab, "7", Nothing, Nothing, Nothing, Nothing, "uvoz", Nothing, Nothing, Nothing, "EUR")
                    SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                    Vnesi(e, Keys.Enter, "70002", "10", "1", Nothing)
                    Using Zatvori As New Timer With {.Interval = 200}
                        AddHandler Zatvori.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Where(Function(f) f.Visible).ToList().ForEach(
                            Sub(f)
                                Try
                                    Dim Tabela As DataTable = f.dsTek.Tables("Podredena")
                                    Analiza = String.Join(",", Tabela.Rows.Cast(Of DataRow)().Where(Function(r) Convert.ToString(r("Sifra_Art")).Trim() <> "").
                                        Select(Function(r) r("Sifra_Art") & " " & Convert.ToDecimal(r("OdnadvorMarza")).ToString("0") & " " & Convert.ToDecimal(r("cNovaProdCena")).ToString("0.00")))
                                Finally
                                    f.Close()
                                End Try
                            End Sub)
                        Zatvori.Start()
                        CType(Objekt(e, "cmdAnaliza"), Button).PerformClick()
                    End Using
                    Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                    Cena = l.Pole("prodcena", 1).Trim()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET auto_devkalk_sysceni = NULL, def_proc_marza = NULL")
        End Try
        Assert.Contains("EXEC sp_devkalk_analiza", Sql.Log())
        Assert.Equal("070002 25 90.71", Analiza)
        Assert.Equal("91", Cena)
        Assert.Contains("EXEC SP_IzmeniDogCena @sifra_art='070002', @dogcena=91", Sql.Log())
    End Sub

    <Fact>
    Public Sub KalkulacijaOdDokumentDavaProdaznaCena()
        Dim Stavki As String = Nothing
        ' a-devkalk, unit 2: a new calculation in EUR takes over (cmdPrevz) the stock receipt 2/20/1
        ' (50 kg of flour 001001); the copied item carries the article's sale price, as a copy from
        ' another calculation or an order does, not zero.
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim e = CType(WTrgP.MeniAktSite.MeniAkt("a-devkalk", "", "", "", Nothing, Nothing), WTrgP.MaskDevKalk)
                Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz", Nothing, Nothing, Nothing, "EUR")
                CType(SqlStandIn.Kontrola(e, "cmdPrevz"), Button).PerformClick()
                Application.DoEvents()
                Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                Stavki = l.Pole("sifart", 1).Trim() & " " & l.Pole("kolic", 1).Trim() & " " & l.Pole("prodcena", 1).Trim()
                e.Close()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.Izbor Then
                    ' The document's unit, type and number.
                    Dim Polinja As New List(Of Control)
                    Dim Sobiraj As Action(Of Control) = Sub(c)
                                                             If TypeOf c Is TextBox Then Polinja.Add(c)
                                                             For Each v As Control In c.Controls : Sobiraj(v) : Next
                                                         End Sub
                    Sobiraj(d)
                    Polinja(0).Text = "2"
                    Polinja(1).Text = "20"
                    Polinja(2).Text = "1"
                    d.DialogResult = DialogResult.Yes
                ElseIf TypeOf d Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("001001 50.0000 55.00", Stavki)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub
End Class
