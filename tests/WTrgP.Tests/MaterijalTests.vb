Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Material documents from their menu entries against the SQL Server stand-in, typed as a user
''' types them (codes and Tab, Enter in the item grids, the screens' buttons): an invoice entered,
''' reopened, changed and deleted (a-matdok), saved and printed, printed on the screen (a-ispfakt),
''' a receipt and its calculation (a-kalk), a pro-forma (a-profak), a journal (a-nalogotv), a
''' compensation and its print (a-komp_sost, a-komp_pec), the price changes (a-promcen,
''' a-promcenaproc, a-promcenagrid), the stock card and current stock showing saved documents
''' (a-kartart, a-tekzal), and in each a harmless mistake the program answers with its own message.
''' </summary>
<Collection("WTrgP")>
Public Class MaterijalTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' The X pointer off the main menu first (as UnvOpcTests): resting on an entry, its handlers
        ' can hold a test under Mono.
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ' Logs in, opens the menu code and hands its screen of type T to Akcija. The program's own
    ' dialogs (MsgKraj, Izbor) are answered "Vo red"; every window that comes up is written down in
    ' Poraki, and message boxes are closed.
    ' Dijalog, when given, answers the program's own dialogs that have no KopceDA instead.
    ' PredDa, when given, fills in a dialog that has KopceDA before it is pressed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T), Optional ByVal Dijalog As Action(Of Form) = Nothing, Optional ByVal PredDa As Action(Of Form) = Nothing)
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            Poraki.Add(If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f), String.Join(" ", Natpisi(f))))
                            If Da IsNot Nothing Then
                                If PredDa IsNot Nothing Then PredDa(f)
                                Da.PerformClick()
                            ElseIf Dijalog IsNot Nothing AndAlso f.GetType().Assembly Is GetType(WTrgP.MaskDokr).Assembly Then
                                Dijalog(f)
                            Else
                                f.Close()
                            End If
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
    Public Sub FakturaSeVnesuvaOtvoraMenuvaIBrise()
        Dim Kupuvac As String = "", Kolicini As String = "", Iznos As Decimal, PoBrisenje As String = ""
        ' A new outgoing invoice: unit 1, type 10, the number it proposes, client 000001, two items
        ' (270.00 plus 5% VAT: 283.50, kept to the type's two decimals).
        Dim Broj As String = NovDokument("10", "000001", "1001", "2", "60", "1002", "3", "50")
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=1, @Sifra_dok=10, @Broj_Dok=" & Broj & " OUTPUT", Log)
        Assert.Contains("@Toc200=283.50,", Log)
        Assert.Contains("@Sifra_Kup='000001'", Log)
        Assert.Contains("@Sifra_art='001001', @Kolic=2, @DokCena=60", Log)
        Assert.Contains("@Sifra_art='001002', @Kolic=3, @DokCena=50", Log)

        ' Reopened by its number: the header and the items come back; the first quantity changes.
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "1", "10", Broj)
                Kupuvac = SqlStandIn.Kontrola(e, "txtSifra_kup").Text
                Iznos = Dokument(e).Toc200
                Kolicini = String.Join(",", Dokument(e).Stavki.Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
                Pole(e, "MatStavki", "txtSifraArt").Focus()
                Vnesi(e, Keys.Enter, Nothing, "5", Nothing)
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Assert.Equal("000001", Kupuvac)
        Assert.Equal(283.5D, Iznos)
        Assert.Equal("001001x2,001002x3", Kolicini)
        Log = Sql.Log()
        Assert.Contains("EXEC SP_IzmeniDokr @Sifra_oe=1, @Sifra_dok=10, @Broj_Dok=" & Broj, Log)
        Assert.Contains("EXEC sp_BrisiStavr_Site @Sifra_oe=1, @Sifra_dok=10, @Broj_Dok=" & Broj, Log)
        Assert.Contains("@Sifra_art='001001', @Kolic=5, @DokCena=60", Log)

        ' Deleted (the program asks first); reopening the number then gives a new document.
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "1", "10", Broj)
                CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                OtvoriDokument(e, "1", "10", Broj)
                PoBrisenje = Dokument(e).SostObj.ToString()
            End Sub)
        Assert.Contains("EXEC SP_BrisiDokr @Sifra_oe=1, @Sifra_dok=10, @Broj_Dok=" & Broj, Sql.Log())
        Assert.Equal("DefiniranNov", PoBrisenje)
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
    Public Sub IzleznaFakturaSePecatiSoKupuvacStavkiIIznosSoZborovi()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' An invoice of 4.5 kg of 001002 at 100 plus 5% VAT, 472.50 in all, printed on the screen.
        Dim Broj As String = NovDokument("10", "000001", "1002", "4.5", "100")
        Dim Prozorci As Integer
        VoMaska(Of WTrgP.PodgFraKalk)("a-ispfakt",
            Sub(p)
                ' A number with no document: the program says so and opens no report.
                SqlStandIn.Kontrola(p, "txtOrgEd").Focus()
                Vnesi(p, Keys.Tab, "1", "10", "9" & Broj)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Prozorci = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Count()
                SqlStandIn.Kontrola(p, "txtBrDok").Focus()
                Vnesi(p, Keys.Tab, Broj)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0.0") & " x " & CDec(r.Cells("DokCena").Value).ToString("0.00"))
            End Sub)
        Assert.Contains("Nema dok", Poraki)
        Assert.Equal(0, Prozorci)
        Assert.Contains("EXEC sp_PodigniDokrSite @Sifra_OE=1, @Sifra_Dok=10, @Broj_Dok=" & Broj, Sql.Log())
        Assert.Contains("Kupuvac", Zaglavie)
        Assert.Equal({"001002 4.5 x 100.00"}, Redovi)
        ' The stored total with its decimals, positive for an invoice: the amount in words carries
        ' no minus.
        Assert.Contains("Toc200 = 472.5000", Zaglavie)
        Assert.Contains("IznosSoBukvi = ~etiristotinisedumdesetidva i 50/100 denari", Zaglavie)
    End Sub

    <Fact>
    Public Sub PriemnicaVlegvaIKalkulacijataJaPokazuva()
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        ' An incoming receipt (type 20) of 10 kg of 001002 at 45 from the supplier 000001.
        Dim Broj As String = NovDokument("20", "000001", "1002", "10", "45")
        Assert.Contains("@VlIzl='V', @Sifra_art='001002', @Kolic=10, @DokCena=45", Sql.Log())
        VoMaska(Of WTrgP.PodgFraKalk)("a-kalk",
            Sub(p)
                ' A calculation of an invoice (type 10, a buyer's document): the program refuses it.
                SqlStandIn.Kontrola(p, "txtOrgEd").Focus()
                Vnesi(p, Keys.Tab, "1", "10", Broj)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtSifraDok").Focus()
                Vnesi(p, Keys.Tab, "20", Broj)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0") & " x " & CDec(r.Cells("DokCena").Value).ToString("0.00"))
            End Sub)
        Assert.Contains("Ne priemn kalk", Poraki)
        Assert.Contains("EXEC sp_PodigniDokrSite @Sifra_OE=1, @Sifra_Dok=20, @Broj_Dok=" & Broj, Sql.Log())
        Assert.Contains("000001 Kupuvac", Zaglavie)
        Assert.Equal({"001002 10 x 45.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub PotvrdiIPecatiJaZacuvuvaIPecatiFakturata()
        Dim Broj As String = ""
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "1", "10", Nothing)
                Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                Vnesi(e, Keys.Tab, "000001")
                VnesiStavki(e, "2001", "1", "75")
                CType(SqlStandIn.Kontrola(e, "cmdPotvPec"), Button).PerformClick()
            End Sub)
        Dim Log As String = Sql.Log()
        Assert.Contains("@Sifra_art='002001', @Kolic=1, @DokCena=75", Log)
        Assert.Contains("EXEC sp_PodigniDokrSite @Sifra_OE=1, @Sifra_Dok=10, @Broj_Dok=" & Broj, Log)
        Assert.Contains("EXEC sp_StavkiPoDok @Sifra_OE=1, @Sifra_Dok=10, @Broj_Dok=" & Broj, Log)
    End Sub

    <Fact>
    Public Sub ProfakturaSeZacuvuvaIOtvora()
        Dim Broj As String = "", Kupuvac As String = "", Stavki As String = ""
        VoMaska(Of WTrgP.MaskNar)("a-profak",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "1", "10", Nothing)
                Broj = SqlStandIn.Kontrola(e, "txtBroj_nar").Text
                Vnesi(e, Keys.Tab, "000001")
                VnesiStavki(e, "1001", "5", "55")
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajNaracki @Sifra_oe=1, @Sifra_nar=10, @Broj_nar=" & Broj & " OUTPUT", Log)
        Assert.Contains("@Sifra_art='001001', @Kolic=5, @DokCena=55", Log)
        VoMaska(Of WTrgP.MaskNar)("a-profak",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "1", "10", Broj)
                Kupuvac = SqlStandIn.Kontrola(e, "txtSifra_kup").Text
                Stavki = String.Join(",", CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).Stavki.Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
            End Sub)
        Assert.Equal("000001", Kupuvac)
        Assert.Equal("001001x5", Stavki)
    End Sub

    <Fact>
    Public Sub KompenzacijaGiPrebivaOtvoreniteStavkiIPecati()
        ' The client 000001 owes an invoice of 315.00 (5 kg at 60 plus 5% VAT) and is owed a receipt.
        Dim Faktura As String = NovDokument("10", "000001", "1002", "5", "60")
        NovDokument("20", "000001", "1002", "10", "45")
        Dim Broj As String = "", Stavki As String = "", Zaglavie As String = "", Redovi() As String = Nothing
        VoMaska(Of WTrgP.MaskKomp)("a-komp_sost",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtBroj_Komp").Focus()
                Broj = SqlStandIn.Kontrola(e, "txtBroj_Komp").Text
                ' Proposing before the client is typed: the program asks for the client.
                CType(SqlStandIn.Kontrola(e, "cmdRaspr"), Button).PerformClick()
                SqlStandIn.Kontrola(e, "txtBroj_Komp").Focus()
                ' The client and the screen's unit 1 (other areas' units hold other documents of 000001).
                Vnesi(e, Keys.Tab, Nothing, "000001", "1")
                CType(SqlStandIn.Kontrola(e, "cmdRaspr"), Button).PerformClick()
                Dim Lista = CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd)
                ' Each item as unit-type/number and its amount (the proposal may cut the offset column).
                Stavki = String.Join("|", Lista.Items.Cast(Of ListViewItem)().Select(Function(r) r.SubItems(3).Text & " " & r.SubItems(4).Text))
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        Assert.Contains("Vn komint", Poraki)
        ' The open items come from the stored documents: the new invoice among them.
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_KartIOS_Komint @Sifra_Za='1', @Sifra_Kup='000001'", Log)
        Assert.Contains("@Sifra_OE='1'", Log)
        Assert.Contains("1-10/" & Faktura & " 315.00", Stavki)
        Assert.DoesNotContain("95-", Stavki)
        Assert.Contains("EXEC SP_ZacuvajKompenz @Broj_komp=" & Broj & " OUTPUT", Log)
        Assert.Contains("EXEC sp_ZacuvajKompStav @Broj_komp=" & Broj & ", @Sifra_oe='1', @Sifra_dok='10'", Log)
        ' a-komp_pec prints it: the client, and what it owes offset against what it is owed.
        VoMaska(Of WTrgP.PodgPecKomp)("a-komp_pec",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtBrKomp").Focus()
                Vnesi(p, Keys.Tab, Broj)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) CDec(r.Cells("Dolzi").Value).ToString("0.00") & " " & CDec(r.Cells("Pobaruva").Value).ToString("0.00"))
            End Sub)
        Assert.Contains("000001  Kupuvac", Zaglavie)
        Assert.NotEmpty(Redovi)
        Assert.Equal(Redovi.Sum(Function(r) CDec(r.Split(" "c)(0))), Redovi.Sum(Function(r) CDec(r.Split(" "c)(1))))
    End Sub

    <Fact>
    Public Sub NalogSeOtvoraIZacuvuva()
        Dim Broj As String = "", Otvoren As String = ""
        ' Journal type 10: the number it proposes, today's date.
        VoMaska(Of WTrgP.MaskNalozi)("a-nalogotv",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifNal").Focus()
                Vnesi(e, Keys.Tab, "10")
                Broj = SqlStandIn.Kontrola(e, "txtBrNal").Text
                Pritisni(e, Keys.Tab)
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                ' Opened again by its number, it is the stored one.
                SqlStandIn.Kontrola(e, "txtSifNal").Focus()
                Vnesi(e, Keys.Tab, "10", Broj)
                Otvoren = CType(Objekt(e, "MoiNalozi"), WTrgP.BazaNalozi).SostObj.ToString()
            End Sub)
        Assert.Contains("EXEC SP_ZacuvajNalozi @Sifra_Nal=10, @Broj_Nal=" & Broj, Sql.Log())
        Assert.Equal("DefiniranOdBaza", Otvoren)
    End Sub

    ' The price of an article in unit 1 as the price change screen shows it when the code is typed.
    Private Shared Function CenaNaArtikl(ByVal e As Form, ByVal Artikl As String) As String
        SqlStandIn.Kontrola(e, "txtSifArt").Focus()
        Vnesi(e, Keys.Tab, Artikl)
        Return SqlStandIn.Kontrola(e, "lblCena").Text
    End Function

    <Fact>
    Public Sub NovataCenaSeZacuvuvaIJaImaArtiklot()
        Dim Pred As String = "", Potoa As String = "", Grid As String = "", Na1001 As String = "", Na1002 As String = ""
        ' a-promcen: flour (001001) from 55 to 58 in unit 1, without sending it to a register.
        VoMaska(Of WTrgP.ObrPromCena)("a-promcen",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtOrgEd").Focus()
                Vnesi(e, Keys.Tab, "1")
                CType(SqlStandIn.Kontrola(e, "chKasa"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(e, "chKasaAPT5"), CheckBox).Checked = False
                ' A price of 0 is refused with the program's message, and nothing is written.
                CenaNaArtikl(e, "1001")
                SqlStandIn.Kontrola(e, "txtNovaCena").Focus()
                Vnesi(e, Keys.Tab, "0")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Pred = CenaNaArtikl(e, "1001")
                SqlStandIn.Kontrola(e, "txtNovaCena").Focus()
                Vnesi(e, Keys.Tab, "58")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Potoa = CenaNaArtikl(e, "1001")
            End Sub)
        Assert.Contains(Poraki, Function(p) p.StartsWith("Nedozvolena cena 0"))
        Assert.Equal({"55.0000", "58.0000"}, {Pred, Potoa})
        Assert.Contains("EXEC sp_902 @Sifra_oe=1, @Sifra_art='001001', @KrCena=58", Sql.Log())
        ' a-promcenaproc: 10% more for the articles 001001 to 001001 (run first without a unit).
        VoMaska(Of WTrgP.ObrPromCenaProc)("a-promcenaproc",
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                SqlStandIn.Kontrola(e, "txtOrgEd").Focus()
                Vnesi(e, Keys.Tab, "1")
                SqlStandIn.Kontrola(e, "txtSifArtOd").Focus()
                Vnesi(e, Keys.Tab, "1001", "1001")
                SqlStandIn.Kontrola(e, "txtProcent").Focus()
                Vnesi(e, Keys.Tab, "10")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Assert.Contains("EXEC sp_PromCenaProc @Sifra_OE='1'", Sql.Log())
        ' a-promcenagrid: the subgroup's articles with their prices (proposed first without a
        ' unit); sugar (001002) gets 62.
        VoMaska(Of WTrgP.ObrPromCeniGrupno)("a-promcenagrid",
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                SqlStandIn.Kontrola(e, "txtOrgEdProm").Focus()
                Vnesi(e, Keys.Tab, "1")
                SqlStandIn.Kontrola(e, "txtSifPodgr").Focus()
                Vnesi(e, Keys.Tab, "1")
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                Dim Lista = CType(Objekt(e, "MojList"), WTrgP.NasLstEd)
                Grid = String.Join("|", Enumerable.Range(1, Lista.BrojNaRedici).Where(Function(r) Lista.Pole("sifart", r) <> "").Select(Function(r) Lista.Pole("sifart", r) & " " & Lista.Pole("tekcena", r)))
                Lista.OdiNaRedicaKolona(2, "novacena", True)
                Vnesi(e, Keys.Enter, "62")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.ObrPromCena)("a-promcen",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtOrgEd").Focus()
                Vnesi(e, Keys.Tab, "1")
                Na1001 = CenaNaArtikl(e, "1001")
                Na1002 = CenaNaArtikl(e, "1002")
            End Sub)
        Assert.StartsWith("001001 63.8000|001002 60.0000", Grid)
        ' Without a unit both are refused with the program's messages.
        Assert.Contains("Vn org ed GOrg ed", Poraki)
        Assert.Contains("Mora org ili gr org", Poraki)
        Assert.Contains("EXEC sp_902 @Sifra_oe='1', @Sifra_art='001002', @KrCena=62", Sql.Log())
        ' The new prices are the articles' prices now.
        Assert.Equal({"63.8000", "62.0000"}, {Na1001, Na1002})
    End Sub

    <Fact>
    Public Sub NovataCenaGoPokazuvaMarzataKakoPriPredlogot()
        Dim Nabavna As Decimal, Marza As String = ""
        ' a-promcenagrid: unit 1 keeps its prices without VAT, so the margin counts the price with
        ' its VAT (sugar 001002, 5 %) against the purchase price, for a new price as for the proposed one.
        VoMaska(Of WTrgP.ObrPromCeniGrupno)("a-promcenagrid",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtOrgEdProm").Focus()
                Vnesi(e, Keys.Tab, "1")
                SqlStandIn.Kontrola(e, "txtSifPodgr").Focus()
                Vnesi(e, Keys.Tab, "1")
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                Dim Lista = CType(Objekt(e, "MojList"), WTrgP.NasLstEd)
                Dim Red As Integer = Enumerable.Range(1, Lista.BrojNaRedici).First(Function(r) Lista.Pole("sifart", r) = "001002")
                Nabavna = Decimal.Parse(Lista.Pole("nabcena", Red), Globalization.CultureInfo.InvariantCulture)
                Lista.OdiNaRedicaKolona(Red, "novacena", True)
                Vnesi(e, Keys.Enter, "63")
                Marza = Lista.Pole("procmarza", Red)
            End Sub)
        Assert.Equal(Math.Round((63D * 1.05D / Nabavna - 1) * 100, 2), Decimal.Parse(Marza, Globalization.CultureInfo.InvariantCulture))
    End Sub

    ' What the screen's error provider says beside a field (an unknown code: "Nepostoi").
    Private Shared Function GreskaNa(ByVal Ekran As Form, ByVal Pole As String) As String
        Return CType(Objekt(Ekran, "GreskaProv"), ErrorProvider).GetError(SqlStandIn.Kontrola(Ekran, Pole))
    End Function

    ' How many times the stand-in has run the procedure so far.
    Private Function Povici(ByVal Procedura As String) As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("EXEC " & Procedura & " "))
    End Function

    <Fact>
    Public Sub GreskiPriVnesotGiKazuvaProgramata()
        Dim Klient As String = "", Nalog As String = "", Dokumenti As Integer = Povici("SP_ZacuvajDokr"), Naracki As Integer = Povici("SP_ZacuvajNaracki")
        ' a-matdok: an unknown client code is marked beside the field; saved without a client, the
        ' invoice is refused with the program's message.
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "1", "10", Nothing)
                Vnesi(e, Keys.Tab, "999999")
                Klient = GreskaNa(e, "txtSifra_kup")
                SqlStandIn.Kontrola(e, "txtSifra_kup").Text = ""
                VnesiStavki(e, "1001", "1", "55")
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        ' a-profak: a pro-forma without a client.
        VoMaska(Of WTrgP.MaskNar)("a-profak",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "1", "10", Nothing)
                VnesiStavki(e, "1001", "5", "55")
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
            End Sub)
        ' a-nalogotv: a journal type that does not exist.
        VoMaska(Of WTrgP.MaskNalozi)("a-nalogotv",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifNal").Focus()
                Vnesi(e, Keys.Tab, "77")
                Nalog = GreskaNa(e, "txtSifNal")
                SqlStandIn.Kontrola(e, "txtSifNal").Text = "10"
            End Sub)
        Assert.Equal("Nepostoi", Klient)
        Assert.Contains("Nevnesen Sifra kup", Poraki)
        Assert.Contains("Ne vnesen kup ", Poraki)
        Assert.Equal("Nepostoi", Nalog)
        Assert.Equal({Dokumenti, Naracki}, {Povici("SP_ZacuvajDokr"), Povici("SP_ZacuvajNaracki")})
    End Sub

    ' The stock of an article in unit 1 as a-tekzal shows it in its preview.
    Private Function Zaliha(ByVal Artikl As String) As Decimal
        Dim Zaglavie As String = "", Redovi() As String = Nothing
        VoMaska(Of WTrgP.PodgZalPoOE)("a-tekzal",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Zaliha").Value).ToString("0.####"))
            End Sub)
        Return CDec(Redovi.Single(Function(r) r.StartsWith(Artikl & " ")).Split(" "c)(1))
    End Function

    <Fact>
    Public Sub KarticataITekovnataZalihaGiPokazuvaatZacuvaniteDokumenti()
        Dim Pred As Decimal = Zaliha("002001"), Nepoznat As String = "", Redovi() As String = Nothing, Zaglavie As String = ""
        ' A receipt of 20 l of juice (002001) and an invoice of 5 l, saved in a-matdok.
        Dim Priemnica As String = NovDokument("20", "000001", "2001", "20", "50")
        Dim Faktura As String = NovDokument("10", "000001", "2001", "5", "75")
        Assert.Equal(Pred + 15, Zaliha("002001"))
        ' a-kartart: an unknown article is marked beside the field; the juice's card lists both.
        VoMaska(Of WTrgP.PodgKartArt)("a-kartart",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtArt").Focus()
                Vnesi(p, Keys.Tab, "9999")
                Nepoznat = GreskaNa(p, "txtArt")
                SqlStandIn.Kontrola(p, "txtArt").Focus()
                Vnesi(p, Keys.Tab, "2001")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Zaglavie, Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & CDec(r.Cells("Vlez").Value).ToString("0.##") & " " & CDec(r.Cells("Izlez").Value).ToString("0.##"))
            End Sub)
        Assert.Equal("Nepostoi", Nepoznat)
        Assert.Contains("20/" & Priemnica & " 20 0", Redovi)
        Assert.Contains("10/" & Faktura & " 0 5", Redovi)
    End Sub

    <Fact>
    Public Sub SeriskiteBroeviSeDavaatPriPriemISePredlagaatPriIzdavanje()
        ' With Konfig matdoksoserbr D (a-konfigizm), a-matdok in unit 92: a receipt (type 20) of 2
        ' fridges 920001, kept by serial number, brings the serial numbers' dialog on saving with two
        ' new numbers, confirmed; an invoice (type 10) of 1 proposes the first of them from the
        ' unit's stock, confirmed.
        Dim Seriski As New List(Of String)
        Dim Konfig = Sub(Vrednost As String)
                         VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "matdoksoserbr"}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     SqlStandIn.Kontrola(k, p(0)).Focus()
                                     Vnesi(k, Keys.Tab, p(1))
                                 Next
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        Dim Dokument = Sub(Tip As String, Komint As String, Kolic As String, Cena As String)
                           VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                               Sub(e)
                                   OtvoriDokument(e, "92", Tip, Nothing)
                                   Vnesi(e, Keys.Tab, Komint)
                                   VnesiStavki(e, "920001", Kolic, Cena)
                                   CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                               End Sub,
                               Sub(d)
                                   Dim Lista = CType(Objekt(d, "lstStavki"), WTrgP.NasLstEd)
                                   Seriski.Add(String.Join(" ", Enumerable.Range(1, Lista.BrojNaRedici).Where(Function(r) Lista.Pole("kontrser", r).Trim() <> "").
                                                           Select(Function(r) Lista.Pole("sifra_art", r).Trim() & ":" & Lista.Pole("kontrser", r).Trim())))
                                   CType(Objekt(d, "btnPotvrdi"), Button).PerformClick()
                               End Sub)
                       End Sub
        Konfig("D")
        Try
            Dokument("20", "000002", "2", "100")
            Dokument("10", "000001", "1", "150")
        Finally
            Konfig("N")
        End Try
        Dim Log As String = Sql.Log()
        Assert.Equal({"920001:CD-920001-00001 920001:CD-920001-00002", "920001:CD-920001-00001"}, Seriski.ToArray())
        Assert.Contains("EXEC SP_ZacuvajKatSerKlas @Sifra_Art='920001', @KontrSer='CD-920001-00002'", Log)
        Assert.Contains("EXEC SP_ZacuvajIzmeni_KatSerKlas @Sifra_Art='920001', @KontrSer='CD-920001-00001'", Log)
        Assert.Contains("EXEC SP_Daj_KatSerKlas_Od_SoMag @Sifra_Oe='92', @Sifra_Art='920001', @Kolku=1", Log)
    End Sub

    <Fact>
    Public Sub FakturaPodMinimalnataZalihaNaGrupataOpomenuva()
        ' With Konfig OpomPodMinZalGrOE KNIZ92 (a-konfigizm), an invoice item that leaves the group's
        ' stock at or below its minimum is warned about: a-matdok, unit 92, type 10, client 000001,
        ' 8 of yogurt 920003 (10 in stock, minimum 5); the invoice is still saved.
        Dim Konfig = Sub(Vrednost As String)
                         VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "OpomPodMinZalGrOE"}), ({"txtGolemina", "6"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     SqlStandIn.Kontrola(k, p(0)).Focus()
                                     Vnesi(k, Keys.Tab, p(1))
                                 Next
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        Konfig("KNIZ92")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "92", "10", Nothing)
                    Vnesi(e, Keys.Tab, "000001")
                    VnesiStavki(e, "920003", "8", "50")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Art:920003 Min.Zal:5"))
        Assert.Contains("EXEC sp_ZalIMinZal @Sif_GrOrg='KNIZ92', @Sifra_Art='920003'", Sql.Log())
        Assert.Contains("@Sifra_art='920003', @Kolic=8, @DokCena=50", Sql.Log())
    End Sub

    <Fact>
    Public Sub PriemNaArtiklKojEdinicataNeSmeeDaGoCuvaSeOdbiva()
        ' With Konfig prov_optdozv Z (a-konfigizm), a receipt item of an article its unit may not
        ' keep (OptZalPoOe Dozvoleno N) is refused: a-matdok, unit 92, type 20, client 000002, cheese
        ' 920002 (refused with the program's message), then yogurt 920003 (kept); saved.
        Dim Konfig = Sub(Vrednost As String)
                         VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "prov_optdozv"}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     SqlStandIn.Kontrola(k, p(0)).Focus()
                                     Vnesi(k, Keys.Tab, p(1))
                                 Next
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        Konfig("Z")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "92", "20", Nothing)
                    Vnesi(e, Keys.Tab, "000002")
                    Dim Sifra As Control = Pole(e, "MatStavki", "txtSifraArt")
                    Sifra.Focus()
                    Vnesi(e, Keys.Enter, "920002")
                    Sifra.Text = ""
                    VnesiStavki(e, "920003", "4", "30")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Art:920002-Sirenje 92"))
        Assert.Contains("EXEC SP_OptZal_Dozv @Sifra_Oe='92', @Sifra_Art='920003'", Sql.Log())
        Assert.Contains("@Sifra_art='920003', @Kolic=4, @DokCena=30", Sql.Log())
        Assert.DoesNotContain("@Sifra_art='920002', @Kolic=", Sql.Log())
    End Sub

    <Fact>
    Public Sub FakturaPoDogovorotNaKomintentotGoDavaDogovorenataCena()
        Dim Dogovori As String() = Nothing
        ' With Konfig cendog D (a-konfigizm), a-matdok lists the client's contracts in force: invoice
        ' of unit 92, type 10, client 920001 offers none or D-92; with D-92 chosen, butter 920004
        ' (2 kg) gets the contract's price 45 as it is typed, and the invoice is saved with it.
        Dim Konfig = Sub(Vrednost As String)
                         VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
                             Sub(k)
                                 For Each p As String() In {({"txtPole", "cendog"}), ({"txtGolemina", "1"}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                                     SqlStandIn.Kontrola(k, p(0)).Focus()
                                     Vnesi(k, Keys.Tab, p(1))
                                 Next
                                 CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "92", "10", Nothing)
                    Vnesi(e, Keys.Tab, "920001")
                    Dim Dog As ComboBox = CType(SqlStandIn.Kontrola(e, "lstDogBr"), ComboBox)
                    Dogovori = Dog.Items.Cast(Of Object)().Select(Function(d) CStr(CallByName(d, "BrojDog", CallType.Get))).ToArray()
                    Dog.Focus()
                    Dog.SelectedIndex = Array.IndexOf(Dogovori, "D-92")
                    e.SelectNextControl(Dog, True, True, True, True)
                    Application.DoEvents()
                    VnesiStavki(e, "920004", "2", Nothing)
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Equal({"", "D-92"}, Dogovori)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_Daj_Dog_Kup @Tip_Cenovnik='I', @Sifra_Kup='920001'", Log)
        Assert.Contains("EXEC sp_Daj_Cen_Kup_Art_Dog @Sifra_Kup='920001', @Sifra_Art='920004', @DogBr='D-92'", Log)
        Assert.Contains("@Sifra_art='920004', @Kolic=2, @DokCena=45", Log)
    End Sub

    ' Runs SQL text on the stand-in, as the operator.
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub PaketOdAkcijaSeRazvivaNaArtikliPriZacuvuvanje()
        Dim Broj As String = "", Artikli As String = ""
        ' Konfig akciiprodtab (read at the login): an invoice of unit 93 with 2 packages 930003 of
        ' promotion AK93 is saved as its articles, 4 bread 930001 at 5 % off and 2 kg flour 930002,
        ' and keeps the packages it sold; reopened and saved again it keeps them once.
        Izvrsi("UPDATE Konfig SET akciiprodtab = 'D'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "93", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "000001")
                    VnesiStavki(e, "930003", "2", "80")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                    OtvoriDokument(e, "93", "10", Broj)
                    Artikli = String.Join(",", Dokument(e).Stavki.Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET akciiprodtab = NULL")
        End Try
        ' The program asks only whether to go on with the change.
        Assert.StartsWith("Prodolzi izm", Assert.Single(Poraki))
        Assert.Equal("930001x4,930002x2", Artikli)
        Assert.Contains("EXEC sp_AkcPromoSet_Podigni @Sifra_Art_Paket='930003'", Sql.Log())
        Assert.Contains("@Sifra_art='930001', @Kolic=4,", Sql.Log())
        Assert.Contains("EXEC sp_BrisiAkciiProd @DokrID=", Sql.Log())
        Dim Paketi As String = Procitaj("SELECT group_concat(p.Sifra_Art_Paket || 'x' || CAST(ABS(p.Kolic) AS INT)) FROM AkciiProd p JOIN Dokr d ON d.DokrID = p.DokrID WHERE d.Sifra_oe = 93 AND d.Sifra_dok = 10 AND d.Broj_dok = " & Broj)
        Assert.Equal("930003x2", Paketi)
    End Sub

    ' One value read from the stand-in, as the operator.
    Private Function Procitaj(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ' Sets a Konfig column as a-konfigizm does (field, its size, value, action D).
    Private Sub Konfig(ByVal Pole As String, ByVal Golemina As String, ByVal Vrednost As String)
        VoMaska(Of WTrgP.ObrKonfigIzm)("a-konfigizm",
            Sub(k)
                For Each p As String() In {({"txtPole", Pole}), ({"txtGolemina", Golemina}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                    SqlStandIn.Kontrola(k, p(0)).Focus()
                    Vnesi(k, Keys.Tab, p(1))
                Next
                CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
            End Sub)
    End Sub

    ' The item grid's cells of the given columns, row by row ("a|b|..."), the empty rows left out.
    Private Shared Function StavkiVoMreza(ByVal Ekran As Form, ByVal ParamArray Koloni() As String) As String()
        Dim Lista = CType(Objekt(Ekran, "MatStavki", "MojList"), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(Lista.Pole(k, r)).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub StavkataGiPredlagaCeniteIPopustiteNaEdinicata()
        ' a-matdok in unit 94, article 940001 (seed/99i-bazaak2.sql): with Konfig cena_grupa_predl D
        ' a receipt (type 20) proposes the sale price of unit 94's group GR94 (77), and Alt+M on the
        ' item names the periodic price list 94 (72.50); on an invoice (type 10) to client 009401
        ' with Konfig rabat_od_podgr D the discount is client type 94's for the subgroup (4), and
        ' with cenkompodgr_spec D and cenkompodgr_kojapodel 1 the client's own for division 94 (6).
        Dim Redovi As New List(Of String)
        Dim Dokument = Sub(Tip As String, Komint As String, PoStavka As Action(Of Form))
                           VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                               Sub(e)
                                   OtvoriDokument(e, "94", Tip, Nothing)
                                   Vnesi(e, Keys.Tab, Komint)
                                   VnesiStavki(e, "940001", "2", "50")
                                   Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic", "cena", "pcena", "rabat"))
                                   If PoStavka IsNot Nothing Then PoStavka(e)
                               End Sub)
                       End Sub
        Konfig("cena_grupa_predl", "1", "D")
        Try
            Dokument("20", "000002",
                Sub(e)
                    Dim Sifra As Control = Pole(e, "MatStavki", "txtSifraArt")
                    Sifra.Focus()
                    Sifra.Text = "940001"
                    ' Alt+M reaches the screen first (KeyPreview), as the key does.
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.M Or Keys.Alt)})
                End Sub)
        Finally
            Konfig("cena_grupa_predl", "1", "")
        End Try
        Konfig("rabat_od_podgr", "1", "D")
        Try
            Dokument("10", "009401", Nothing)
            Konfig("cenkompodgr_spec", "1", "D")
            Konfig("cenkompodgr_kojapodel", "1", "1")
            Dokument("10", "009401", Nothing)
        Finally
            Konfig("rabat_od_podgr", "1", "")
            Konfig("cenkompodgr_spec", "1", "")
            Konfig("cenkompodgr_kojapodel", "1", "")
        End Try
        Assert.Equal({"940001|2|50.00|77.00|0", "940001|2|50.00|60.00|4.0000", "940001|2|50.00|60.00|6.0000"}, Redovi.ToArray())
        Assert.Contains(Poraki, Function(p) p.StartsWith("Vo per.cenovnik 94 od 01.01.2026 - 31.12.2050 so cena 72.50"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_PodigniCenaZaGrOrg @sifra_oe='94', @sifra_art='940001'", Log)
        Assert.Contains("EXEC sp_ArtEVoPerCenovnikPoOrgEd @Sifra_Art='940001', @Sifra_OE='94'", Log)
        Assert.Contains("EXEC SP_DajRabatZaTipKup @tipkup='94', @sifra_art='940001'", Log)
        Assert.Contains("EXEC SP_DajRabat_Kup_Podel @Sifra_Kup='009401', @Sifra_art='940001', @KojaPodel='1'", Log)
    End Sub

    ' A key pressed in a document screen: the screen sees it first (KeyPreview), as the key does.
    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Taster As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Ekran, New Object() {New KeyEventArgs(Taster)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub PrenosotGiPredlagaStavkiteIPovtornoSeOtvora()
        ' a-matdok, transfer type 941 from unit 94 to its warehouse 941 (seed/99i-bazaak2.sql): Alt+F4
        ' up to 1000 proposes the 3 of 940001 the warehouse is short of; with Konfig opc_alt_f4 M it
        ' takes over the warehouse's invoices (type 10) of December (3 for 180, 60 each); neither is
        ' saved. Alt+O proposes 23, up to the warehouse's maximum of 20; saved, reopened.
        Dim Redovi As New List(Of String)
        Dim Broj As String = ""
        Dim Prenos = Sub(Taster As Keys, Dijalog As Action(Of Form))
                         VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                             Sub(e)
                                 OtvoriDokument(e, "94", "941", Nothing)
                                 Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                                 Vnesi(e, Keys.Tab, "941")
                                 Kopce(e, Taster)
                                 Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic", "cena"))
                                 If Taster = (Keys.O Or Keys.Alt) Then CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                             End Sub, Dijalog)
                     End Sub
        Prenos(Keys.F4 Or Keys.Alt,
            Sub(d)
                CType(Objekt(d, "txtIznosDo"), Control).Text = "1000"
                CType(Objekt(d, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Konfig("opc_alt_f4", "1", "M")
        Try
            Prenos(Keys.F4 Or Keys.Alt,
                Sub(d)
                    CType(Objekt(d, "txtSifDok"), Control).Text = "10"
                    CType(Objekt(d, "txtDatOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                    CType(Objekt(d, "txtDatDo"), DateTimePicker).Value = New Date(2026, 12, 15)
                    CType(Objekt(d, "cmdPrikazi"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("opc_alt_f4", "1", "")
        End Try
        Prenos(Keys.O Or Keys.Alt, Nothing)
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "94", "941", Broj)
                Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic", "cena"))
            End Sub)
        Assert.Equal({"940001|3|60.00", "940001|3|60.00", "940001|23|60.00", "940001|23|60.00"}, Redovi.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_neg_vtora_poz_prva @Sifra_oe='94', @Sifra_Prim='941'", Log)
        Assert.Contains("EXEC sp_Vrednost_PoArt @Sifra_Oe='941', @Sifra_Dok='10'", Log)
        Assert.Contains("EXEC SP_PredlogTreb @Sifra_Oe_Dava='94', @Sifra_Oe_Prima='941'", Log)
        Assert.Contains("EXEC SP_DokrId @Sifra_oe=941, @Sifra_dok=941, @Broj_Dok=" & Broj & ", @Sifra_Prim=94, @Imadodatna='P'", Log)
    End Sub

    <Fact>
    Public Sub FakturaSoPaketGoRazvivaPaketotIGoPamti()
        ' With Konfig akciiprodtab D (a-konfigizm), a-matdok, invoice of unit 94 to client 009401: 2 of
        ' the promotion package 940010 (AK94, seed/99i-bazaak2.sql) are expanded on saving into 4 of
        ' coffee 940001 at 10 % off and 2 of sugar 940002 at 5 % off, and the document keeps that it
        ' sold 2 packages; reopened it shows them, deleted it forgets them.
        Dim Broj As String = "", Redovi As String() = Nothing
        Konfig("akciiprodtab", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "009401")
                    VnesiStavki(e, "940010", "2", "160")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", Broj)
                    Redovi = StavkiVoMreza(e, "sifra_art", "kolic", "rabat", "artpaket")
                    CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("akciiprodtab", "1", "")
        End Try
        Assert.Equal({"940001|4|10.0000|940010", "940002|2|5.0000|940010"}, Redovi)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_AkcPromoSet_Podigni @Sifra_Art_Paket='940010'", Log)
        Assert.Contains("@Sifra_Art_Paket='940010', @Kolic=2", Log)
        Assert.Contains("EXEC sp_PodigniAkciiProd @DokrID=", Log)
        Assert.Contains("EXEC sp_BrisiAkciiProd @DokrID=", Log)
    End Sub

    <Fact>
    Public Sub FakturaOdNarackaGoPamtiRealiziranotoOdNarackata()
        ' With Konfig TipNarBO 55 and az_stanaracreal D (a-konfigizm), a-matdok, invoice of unit 94 to
        ' client 009401 taking over order 94/55/1 ("od profaktura": 10 of 940001, 4 of them delivered
        ' already, seed/99i-bazaak2.sql): the item is the 6 still due; saved, the order is realised,
        ' and a second invoice taking it over gets nothing more of it.
        Dim Redovi As New List(Of String)
        Dim Broj As String = ""
        Dim Naracka = Sub(f As Form)
                          If Not TypeOf f Is WTrgP.Izbor Then Return
                          Dim Vnes = f.Controls.OfType(Of Control)().Where(Function(c) TypeOf c Is TextBox).OrderBy(Function(c) c.Top).ToList()
                          For Each p In Vnes.Zip({"94", "55", "1"}, Function(c, v) New With {c, v})
                              p.c.Focus()
                              p.c.Text = p.v
                          Next
                      End Sub
        Dim Faktura = Sub(Zacuvaj As Boolean)
                          VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                              Sub(e)
                                  OtvoriDokument(e, "94", "10", Nothing)
                                  If Zacuvaj Then Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                                  Vnesi(e, Keys.Tab, "009401")
                                  CType(SqlStandIn.Kontrola(e, "cmdOdProfra"), Button).PerformClick()
                                  Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic"))
                                  If Zacuvaj Then CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                              End Sub, Nothing, Naracka)
                      End Sub
        Konfig("TipNarBO", "10", "55")
        Konfig("az_stanaracreal", "1", "D")
        Try
            Faktura(True)
            Faktura(False)
            ' The saved invoice is deleted again: its 6 would leave unit 94 without coffee to transfer.
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", Broj)
                    CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("TipNarBO", "10", "")
            Konfig("az_stanaracreal", "1", "")
        End Try
        Assert.Equal({"940001|6", "940001|0"}, Redovi.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_Realizirano_PoNar @Sifra_OE='94', @Sifra_Nar='55', @Broj_Nar='1'", Log)
        Assert.Matches("EXEC sp_ZacuvajStaNaracReal @NarId=\d+, @Sifra_Art='940001', @DokrId=\d+, @Kolic=6", Log)
    End Sub

    <Fact>
    Public Sub IzmenetDokumentGiZadrzuvaSeriskiteBroeviIAmbalazata()
        ' With Konfig sorandbrstavr D and amb_vo_art D (a-konfigizm), a-matdok: invoice 94/10/2
        ' (seed/99i-bazaak2.sql, 1 of 940001 with serial number SB-94-0001) reopened loads its serial
        ' numbers and packaging lines; its quantity changed to 2 and saved, the serial number is
        ' written again with the items.
        Dim Redovi As String() = Nothing
        Konfig("sorandbrstavr", "1", "D")
        Konfig("amb_vo_art", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", "2")
                    Pole(e, "MatStavki", "txtSifraArt").Focus()
                    Vnesi(e, Keys.Enter, Nothing, "2", Nothing)
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", "2")
                    Redovi = StavkiVoMreza(e, "sifra_art", "kolic")
                End Sub)
        Finally
            Konfig("sorandbrstavr", "1", "")
            Konfig("amb_vo_art", "1", "")
        End Try
        Assert.Equal({"940001|2"}, Redovi)
        Assert.DoesNotContain(Poraki, Function(p) p.Contains("Greska"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_PodigniStaAmbal @dokrid=", Log)
        Assert.Contains("EXEC sp_BrisiBrStavr @Sifra_oe=94, @Sifra_dok=10, @Broj_Dok=2", Log)
        Assert.Matches("EXEC sp_ZacuvajBrStavrArt @DokrId=\d+, @Sifra_Art='940001', @SeriskiBr='SB-94-0001'", Log)
        Assert.Matches("EXEC sp_PodigniBrStavrSite @DokrID=\d+", Log)
    End Sub

    <Fact>
    Public Sub DokumentotSeOtvoraOdMagacinotIBriseSoKasata()
        ' a-matdok, unit 94 (seed/99i-bazaak2.sql): with Konfig MagSt_so_tipd 942 the dispatch
        ' 94/942/1, which has only warehouse items, opens with them summed per article; with
        ' Upl_Odma_Dokr_Kasa D deleting invoice 94/10/4 also deletes its receipt in the cash book.
        Dim Redovi As String() = Nothing
        Konfig("MagSt_so_tipd", "10", "942")
        Konfig("Upl_Odma_Dokr_Kasa", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "942", "1")
                    Redovi = StavkiVoMreza(e, "sifra_art", "kolic")
                End Sub)
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", "4")
                    CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("MagSt_so_tipd", "10", "")
            Konfig("Upl_Odma_Dokr_Kasa", "1", "")
        End Try
        Assert.Equal({"940001|5", "940002|2"}, Redovi)
        Assert.Matches("EXEC sp_DajZbStavOdMagStavr @DokrID=\d+", Sql.Log())
        Assert.Matches("EXEC sp_BrisiKasStav_DokrID @DokrID=\d+", Sql.Log())
        Assert.Equal("0", Procitaj("SELECT COUNT(*) FROM KasStav WHERE Sifra_Nal = 94 AND Opis = 'Naplata 94/10/4'"))
    End Sub

    <Fact>
    Public Sub KupuvacSoNivoBezZabranetiTipoviSePrifaka()
        ' a-matdok, new invoice of unit 1 to client 003901 (level 34, seed/99zz-param20.sql): with
        ' Konfig SifNivoZabrFK 34 and no SifNivoZabrTipDok, the level forbids no document type, so
        ' the client is taken without a message.
        Dim Kupuvac As String = Nothing, Poraki2 As String() = Nothing
        Konfig("SifNivoZabrFK", "10", "34")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "1", "10", Nothing)
                    Dim Pred As Integer = Poraki.Count
                    Vnesi(e, Keys.Tab, "003901")
                    Kupuvac = SqlStandIn.Kontrola(e, "txtSifra_kup").Text
                    Poraki2 = Poraki.Skip(Pred).ToArray()
                End Sub)
        Finally
            Konfig("SifNivoZabrFK", "10", "")
        End Try
        Assert.Equal("003901", Kupuvac)
        Assert.Empty(Poraki2)
    End Sub

    ' Fills a choice dialog's (Izbor) fields from the top with the values.
    Private Shared Function VoIzbor(ByVal ParamArray Vrednosti() As String) As Action(Of Form)
        Return Sub(f)
                   If Not TypeOf f Is WTrgP.Izbor Then Return
                   Dim Vnes = f.Controls.OfType(Of Control)().Where(Function(c) TypeOf c Is TextBox).OrderBy(Function(c) c.Top).ToList()
                   For i As Integer = 0 To Math.Min(Vrednosti.Length, Vnes.Count) - 1
                       Vnes(i).Focus()
                       Vnes(i).Text = Vrednosti(i)
                   Next
               End Sub
    End Function

    <Fact>
    Public Sub NovDokumentPrevzemaZbirenIDokumentiPoDatum()
        ' a-matdok, new invoice of unit 94 to client 009401 (seed/99i-bazaak2.sql): "Prevzemi" of the
        ' collective invoice 94/943/1 brings the items of the invoices it gathers (4 of 940001, 3 of
        ' 940002); "po datum" of unit 94's invoices (type 10) of 9.12.2026 brings invoice 94/10/5's
        ' 3 of 940002 at 45.
        Dim Redovi As New List(Of String)
        ' Konfig prevzdok3 D: "Prevzemi" asks for the unit and type too.
        Konfig("prevzdok3", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "94", "10", Nothing)
                    Vnesi(e, Keys.Tab, "009401")
                    CType(SqlStandIn.Kontrola(e, "cmdPrevz"), Button).PerformClick()
                    Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic"))
                End Sub, Nothing, VoIzbor("94", "943", "1"))
        Finally
            Konfig("prevzdok3", "1", "")
        End Try
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "94", "10", Nothing)
                Vnesi(e, Keys.Tab, "009401")
                CType(SqlStandIn.Kontrola(e, "cmdPoDat"), Button).PerformClick()
                Redovi.AddRange(StavkiVoMreza(e, "sifra_art", "kolic", "cena"))
            End Sub,
            Sub(d)
                If Not TypeOf d Is WTrgP.NorrelorPoDat Then d.Close() : Return
                Dim Pd = CType(d, WTrgP.NorrelorPoDat)
                Pd.txtTipDok.Text = "10"
                Pd.txtOrgEd.Text = "94"
                Pd.txtDatumOd.Value = New Date(2026, 12, 9)
                Pd.txtDatumDo.Value = New Date(2026, 12, 9)
                CType(Objekt(d, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Equal({"940001|4", "940002|3", "940002|3|45.00"}, Redovi.ToArray())
        Assert.Contains("EXEC sp_PodigniDokrZbStavr @Sifra_OE='94', @Sifra_Dok='943', @Broj_Dok=1", Sql.Log())
        Assert.Contains("EXEC sp_ZbirniDokumenti @OdKade='D', @Sifra_oe='94', @Sifra_dok_lista='10'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PriemnicaNePrimaPaletaKojaVekeJaPrimil()
        ' With Konfig dalisscc D (a-konfigizm; the program reads it as it starts), a-magstavr, a new
        ' receipt (20) of unit 46: flour 460001 typed on pallet 046000000000046013, which receipt
        ' 46/20/4601 took in already (seed/99r-baza4.sql), is refused with the message naming it.
        Dim Napisi = Sub(m As Form, Ime As String, Tekst As String)
                         Dim k As Control = SqlStandIn.Kontrola(m, Ime)
                         k.Focus()
                         k.Text = Tekst
                         m.SelectNextControl(k, True, True, True, True)
                     End Sub
        Konfig("dalisscc", "1", "D")
        WTrgP.TekParam.DaliSSCC = "D"
        Try
            VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(m)
                    Napisi(m, "txtSifOETros", "46")
                    Napisi(m, "txtSifDok", "20")
                    SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                    Application.DoEvents()
                    Napisi(m, "txtSifra_kup", "000002")
                    Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    For Each p As String() In {({"sifart", "txtSifArt", "460001"}), ({"kolic", "txtKolic", "5"}), ({"sscc", "txtSSCC", "046000000000046013"})}
                        l.OdiNaRedicaKolona(1, p(0))
                        SqlStandIn.Kontrola(m, p(1)).Text = p(2)
                    Next
                    l.OdiNaRedicaKolona(1, "sifart")
                    Application.DoEvents()
                End Sub)
        Finally
            Konfig("dalisscc", "1", "")
            WTrgP.TekParam.DaliSSCC = ""
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("46-20/4601"))
        Assert.Contains("EXEC sp_PostoiSSCCVoMagStavrKakoVlezZaDok @SSCC_Oznaka='046000000000046013', @DokrID=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProfakturaSoSeriskiBroeviSeBrise()
        ' a-profak, pro-forma 6/10/6002 whose box 600001 carries serial numbers 1 to 3 (KontrSer "SB>", as
        ' the order screens give them with Konfig PocSifArtSoSerBr; seed/99x-baza6.sql) deleted: the
        ' numbers are given back first (sp_BrisiBrStaNarac), then the order goes; reopened it is new.
        Dim Stavki As String = "", PoBrisenje As String = ""
        VoMaska(Of WTrgP.MaskNar)("a-profak",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "6", "10", "6002")
                Stavki = String.Join(",", CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).Stavki.Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
                CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "6", "10", "6002")
                PoBrisenje = CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).SostObj.ToString()
            End Sub)
        Assert.Equal("600001x3", Stavki)
        Assert.Matches("EXEC sp_BrisiBrStaNarac @NarId=\d+", Sql.Log())
        Assert.Equal("DefiniranNov", PoBrisenje)
    End Sub

    <Fact>
    Public Sub ProfakturaIspecatenaNeSeMenuva()
        ' With Konfig nar_form_avt_minmaxopt D (read as the order screen opens), a-profak: pro-forma
        ' 6/10/6003, printed already (Stat_Nar P), is refused with the program's message; 6/10/6004, still
        ' in preparation, opens with its item (sp_ProvPoslStsNar; seed/99x-baza6.sql).
        Dim PoIspecatena As String(), Stavki As String = ""
        Konfig("nar_form_avt_minmaxopt", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "6", "10", "6003")
                    Application.DoEvents()
                    PoIspecatena = Poraki.ToArray()
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "6", "10", "6004")
                    Stavki = String.Join(",", CType(Objekt(e, "MojNar"), WTrgP.BazaNaracki).Stavki.Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
                End Sub)
        Finally
            Konfig("nar_form_avt_minmaxopt", "1", "")
        End Try
        Assert.Contains("Mark nar", PoIspecatena)
        Assert.Equal(1, Poraki.Where(Function(p) p = "Mark nar").Count())
        Assert.Equal("600002x4", Stavki)
        Assert.Matches("EXEC sp_ProvPoslStsNar @NarID=\d+", Sql.Log())
    End Sub

    <Fact>
    Public Sub NovDokumentPrevzemaNedostigOdPopisKajKupuvac()
        ' With Konfig Prevz_Pecat D, a-matdok, a new invoice of unit 6 to client 000601: "po datum" asks
        ' only the dates (1. to 10.12.2026) and brings what the client's stocktaking documents of those
        ' days count short (seed/99x-baza6.sql): 14 boxes 600001 less 10 counted, 4 at its price 150;
        ' the bags, all counted, and the document of 20.12. bring nothing (sp_Pecat_Art_Po_PopisDok).
        Dim Redovi As String() = Nothing
        Konfig("prevz_pecat", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "6", "10", Nothing)
                    Vnesi(e, Keys.Tab, "000601")
                    CType(SqlStandIn.Kontrola(e, "cmdPoDat"), Button).PerformClick()
                    Redovi = StavkiVoMreza(e, "sifra_art", "kolic", "cena")
                End Sub,
                Sub(d)
                    If Not TypeOf d Is WTrgP.NorrelorDatOdDo Then d.Close() : Return
                    Dim Pd = CType(d, WTrgP.NorrelorDatOdDo)
                    Pd.txtDatumOd.Value = New Date(2026, 12, 1)
                    Pd.txtDatumDo.Value = New Date(2026, 12, 10)
                    CType(Objekt(d, "cmdPrikazi"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("prevz_pecat", "1", "")
        End Try
        Assert.Equal({"600001|4|150.00"}, Redovi)
        Assert.Contains("EXEC sp_Pecat_Art_Po_PopisDok @RbrPopis='1', @Sifra_Oe=2, @Sifra_Dok=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub PrenosnicaSoStiloviDavaMagStavkiNaPrimacot()
        ' With Konfig dalistil D (the program reads it as it starts), a-matdok, a new transfer of type 606
        ' from unit 6 to unit 606 (seed/99x-baza6.sql) with 2 boxes 600001, saved: the receiving document
        ' gets its stock lines from the transfer's items (sp_ZacuvajMagStavrOdStavr).
        Dim Broj As String = "", Bese As String = WTrgP.TekParam.DaliStil
        Konfig("dalistil", "1", "D")
        WTrgP.TekParam.DaliStil = "D"
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "6", "606", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Dim Prima As Control = SqlStandIn.Kontrola(e, "txtSifra_prim")
                    Prima.Focus()
                    Vnesi(e, Keys.Tab, "606")
                    VnesiStavki(e, "600001", "2", "150")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("dalistil", "1", "")
            WTrgP.TekParam.DaliStil = Bese
        End Try
        ' The receiving document 606/606 of that number in a-magstavr: its stock line.
        Dim Redovi As New List(Of String)
        VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
            Sub(m)
                For Each p As String() In {({"txtSifOETros", "606"}), ({"txtSifDok", "606"}), ({"txtBrDok", Broj})}
                    Dim k As Control = SqlStandIn.Kontrola(m, p(0))
                    k.Focus()
                    k.Text = p(1)
                    m.SelectNextControl(k, True, True, True, True)
                Next
                Application.DoEvents()
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                For r As Integer = 1 To l.BrojNaRedici
                    If l.Pole("sifart", r).Trim <> "" Then Redovi.Add(l.Pole("sifart", r).Trim & "|" & CDec(l.Pole("kolic", r)).ToString("0"))
                Next
            End Sub)
        Assert.Equal({"600001|2"}, Redovi)
        Assert.Contains("EXEC sp_ZacuvajMagStavrOdStavr @DokrId=", Sql.Log())
        Assert.Contains("@Sifra_Oe='606', @Sifra_Dok='606', @Broj_Dok='" & Broj & "', @Sifra_Prim='6'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NarackaSePecatiPoLokacii()
        ' With Konfig PecNaracPoLok D (read as the order screen prints), a-profak, order 6/55/6001 confirmed
        ' and printed: it is printed once per location of its items (sp_VratiLokacii), A6 and B6, each with
        ' that location's items (seed/99x-baza6.sql).
        Konfig("PecNaracPoLok", "1", "D")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "6", "55", "6001")
                    CType(SqlStandIn.Kontrola(e, "cmdPotvPec"), Button).PerformClick()
                End Sub)
        Finally
            Konfig("PecNaracPoLok", "1", "")
        End Try
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_VratiLokacii @Sifra_OE=6, @Sifra_Nar=55, @Broj_Nar=6001", Log)
        Assert.Contains("EXEC sp_StavkiPoNarac @Sifra_OE=6, @Sifra_Nar=55, @Broj_Nar=6001, @Lokacija='A6'", Log)
        Assert.Contains("EXEC sp_StavkiPoNarac @Sifra_OE=6, @Sifra_Nar=55, @Broj_Nar=6001, @Lokacija='B6'", Log)
    End Sub

    <Fact>
    Public Sub PriemnicaNaNovaPaletaJaZapisuvaPaletataSoArtiklot()
        ' With Konfig dalisscc D, a-magstavr, a new receipt (20) of unit 7: 5 kg of flour 070001 on a
        ' new pallet 007000000000007015, saved: the program asks whether the pallet carries the article
        ' already and, as it does not, keeps the pallet and the article on it.
        Dim Napisi = Sub(m As Form, Ime As String, Tekst As String)
                         Dim k As Control = SqlStandIn.Kontrola(m, Ime)
                         k.Focus()
                         k.Text = Tekst
                         m.SelectNextControl(k, True, True, True, True)
                     End Sub
        Konfig("dalisscc", "1", "D")
        WTrgP.TekParam.DaliSSCC = "D"
        Try
            VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(m)
                    Napisi(m, "txtSifOETros", "7")
                    Napisi(m, "txtSifDok", "20")
                    SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                    Application.DoEvents()
                    Napisi(m, "txtSifra_kup", "000002")
                    Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    For Each p As String() In {({"sifart", "txtSifArt", "070001"}), ({"kolic", "txtKolic", "5"}), ({"sscc", "txtSSCC", "007000000000007015"})}
                        l.OdiNaRedicaKolona(1, p(0))
                        SqlStandIn.Kontrola(m, p(1)).Text = p(2)
                    Next
                    l.OdiNaRedicaKolona(2, "sifart")
                    Application.DoEvents()
                    CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                    Application.DoEvents()
                End Sub)
        Finally
            Konfig("dalisscc", "1", "")
            WTrgP.TekParam.DaliSSCC = ""
        End Try
        Assert.Contains("EXEC sp_Daj_SSCCiArt @SSCC_Oznaka='007000000000007015', @Sifra_Art='070001'", Sql.Log())
        Assert.Equal("1", Procitaj("SELECT COUNT(*) FROM SSCC WHERE SSCC_Oznaka = '007000000000007015'"))
        Assert.Equal("070001 5", Procitaj("SELECT Sifra_Art || ' ' || CAST(Kolic AS INT) FROM SSCC_Artikli WHERE SSCC_Oznaka = '007000000000007015'"))
    End Sub

    <Fact>
    Public Sub FakturaNaEdinicaSoUsloviGoZemaPopustotNaKupuvacotZaDivizijata()
        Dim Popust As Decimal = -1
        ' Konfig podelartzarabat V (read at the login): a-matdok, a new invoice (10) of unit 7, which
        ' sells in division 7 on the clients' conditions: client 070001 brings its 12 % of division 7
        ' (not the 3 % of division 71) as the document's quantity discount (seed/99y-baza7.sql).
        Izvrsi("UPDATE Konfig SET podelartzarabat = 'V'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "7", "10", Nothing)
                    Vnesi(e, Keys.Tab, "070001")
                    Popust = e.SegaKomintUcesKol
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET podelartzarabat = NULL")
        End Try
        Assert.Contains("EXEC sp_PodigniUslKolRabKomint @Sifra_Kup='070001', @Tip_Podelba='V'", Sql.Log())
        Assert.Equal(12D, Popust)
    End Sub

    <Fact>
    Public Sub PriemnicaOdRabotenNalogGoDavaRandmanotNaStavkite()
        ' Konfig MagSt_VoStavr_TipD 60 (read as the screen opens): a-magstavr on the receipt 7/60/701 of
        ' work order 7/7 in unit 7, which takes the supplier from the items: 5 of coffee 070002 typed
        ' and saved become the document's item; the order's requisition consumed 40 of flour weighing
        ' 0.5 (20), so the item's yield is 5 x 100 / 20 = 25 % (seed/99y-baza7.sql).
        Dim Napisi = Sub(m As Form, Ime As String, Tekst As String)
                         Dim k As Control = SqlStandIn.Kontrola(m, Ime)
                         k.Focus()
                         k.Text = Tekst
                         m.SelectNextControl(k, True, True, True, True)
                     End Sub
        Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = '60'")
        Try
        VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
            Sub(m)
                Napisi(m, "txtSifOETros", "7")
                Napisi(m, "txtSifDok", "60")
                Napisi(m, "txtBrDok", "701")
                Application.DoEvents()
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                For Each p As String() In {({"sifart", "txtSifArt", "070002"}), ({"kolic", "txtKolic", "5"})}
                    l.OdiNaRedicaKolona(1, p(0))
                    SqlStandIn.Kontrola(m, p(1)).Text = p(2)
                Next
                l.OdiNaRedicaKolona(2, "sifart")
                Application.DoEvents()
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Application.DoEvents()
            End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = NULL")
        End Try
        Assert.Contains("EXEC sp_DajVkTezTrosZaRabNal @DokrID=", Sql.Log())
        ' The yield is kept in hundredths of a per cent.
        Assert.Equal("070002 5 2500", Procitaj("SELECT s.Sifra_Art || ' ' || CAST(s.Kolic AS INT) || ' ' || CAST(s.Proc_Rand AS INT) FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID WHERE d.Sifra_oe = 7 AND d.Sifra_dok = 60 AND d.Broj_dok = 701"))
    End Sub

    <Fact>
    Public Sub PriemnicaSoAltKolicinaJaCuvaAltKolicinataNaArtiklSoFaktor()
        ' Konfig MagSt_VoStavr_TipD 20 (read as the screen opens), unit 7 with alternative quantities
        ' (OrgEd Alt_Kolic_Dali D) and yeast 070003 packed 6 a box (KatArt imakomerc 6): a-magstavr, a
        ' new receipt (20) of unit 7 from supplier 000002, 12 of the yeast in 2 boxes typed and saved:
        ' the document's item keeps the 2 boxes typed as its alternative quantity.
        Dim Napisi = Sub(m As Form, Ime As String, Tekst As String)
                         Dim k As Control = SqlStandIn.Kontrola(m, Ime)
                         k.Focus()
                         k.Text = Tekst
                         m.SelectNextControl(k, True, True, True, True)
                     End Sub
        Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = '20'")
        Izvrsi("UPDATE OrgEd SET Alt_Kolic_Dali = 'D' WHERE Sifra_OE = 7")
        Izvrsi("UPDATE KatArt SET imakomerc = 6 WHERE Sifra_Art = '070003'")
        Try
            VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(m)
                    Napisi(m, "txtSifOETros", "7")
                    Napisi(m, "txtSifDok", "20")
                    SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                    Application.DoEvents()
                    Napisi(m, "txtSifra_kup", "000002")
                    Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    For Each p As String() In {({"sifart", "txtSifArt", "070003"}), ({"kolic", "txtKolic", "12"}), ({"altserbr", "txtAltSerBr", "2"})}
                        l.OdiNaRedicaKolona(1, p(0))
                        SqlStandIn.Kontrola(m, p(1)).Text = p(2)
                    Next
                    l.OdiNaRedicaKolona(2, "sifart")
                    Application.DoEvents()
                    CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                    Application.DoEvents()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = NULL")
            Izvrsi("UPDATE OrgEd SET Alt_Kolic_Dali = NULL WHERE Sifra_OE = 7")
            Izvrsi("UPDATE KatArt SET imakomerc = 0 WHERE Sifra_Art = '070003'")
        End Try
        Assert.Equal("070003 12 2", Procitaj("SELECT s.Sifra_Art || ' ' || CAST(s.Kolic AS INT) || ' ' || CAST(s.Alt_Kolic AS INT) FROM Stavr s WHERE s.Sifra_OE = 7 AND s.Sifra_Dok = 20 AND s.Sifra_Art = '070003'"))
    End Sub

    <Fact>
    Public Sub PriemnicaSoFiksnaMarzaGoDavaProdaznataCenaOdOpsegot()
        ' Konfig fix_marza_fond 2 (read as the screen opens): a-matdok, a new receipt (20) of unit 7
        ' from supplier 000002: 10 of medicine 807001 at 80 falls in the band up to 100, whose fixed
        ' margin 15 gives the sale price 95 (seed/99y-baza7.sql).
        Izvrsi("UPDATE Konfig SET fix_marza_fond = 2")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "7", "20", Nothing)
                    Vnesi(e, Keys.Tab, "000002")
                    VnesiStavki(e, "807001", "10", "80")
                    CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET fix_marza_fond = NULL")
        End Try
        Assert.Contains("EXEC SP_DajIzn_MarzaZaCena @Cena=80", Sql.Log())
        Assert.Equal("807001 10 80 95", Procitaj("SELECT s.Sifra_Art || ' ' || CAST(s.Kolic AS INT) || ' ' || CAST(s.DokCena AS INT) || ' ' || CAST(s.MagCena AS INT) FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID WHERE d.Sifra_oe = 7 AND d.Sifra_dok = 20 AND s.Sifra_Art = '807001'"))
    End Sub

    <Fact>
    Public Sub PriemnicaSoUslugaPredArtiklotGoRaznesuvaTrosokotNaArtiklot()
        ' Konfig tros_vo_nabcena D (read at the login): a-matdok, a new receipt (20) of unit 1 from
        ' supplier 000001, 1 of the service 008001 at 100 and then 2 of 001002 at 50: the service's
        ' 100 goes into the article's purchase price (doubled), though the service is not the last row.
        Dim Broj As String
        Izvrsi("UPDATE Konfig SET tros_vo_nabcena = 'D'")
        Try
            Broj = NovDokument("20", "000001", "8001", "1", "100", "1002", "2", "50")
        Finally
            Izvrsi("UPDATE Konfig SET tros_vo_nabcena = NULL")
        End Try
        Assert.Equal("008001 0|001002 2", Procitaj("SELECT group_concat(s.Sifra_Art || ' ' || CAST(ROUND(s.NabCena / s.DokCena) AS INT), '|') FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID WHERE d.Sifra_oe = 1 AND d.Sifra_dok = 20 AND d.Broj_dok = " & Broj))
    End Sub
    <Fact>
    Public Sub ProfakturaKopceFakturnaDavaFakturnaCena()
        ' Konfig ceni_fix_kolku 3 and fakturna_sifrovnik D (read at the login): a-profak, a new
        ' pro-forma of unit 1 to 000001, 5 of 001001 typed, then the invoice-price button: the price
        ' becomes the article's invoice price, 38.5 (seed/10-osnovni.sql), not its sixth price (0).
        Dim Cena As String = ""
        Izvrsi("UPDATE Konfig SET ceni_fix_kolku = 3, fakturna_sifrovnik = 'D'")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "1", "10", Nothing, "000001")
                    Pole(e, "MatStavki", "txtSifraArt").Focus()
                    Vnesi(e, Keys.Enter, "1001", "5")
                    CType(Pole(e, "MatStavki", "btnFakturna"), RadioButton).PerformClick()
                    Application.DoEvents()
                    Cena = Pole(e, "MatStavki", "txtCena").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET ceni_fix_kolku = NULL, fakturna_sifrovnik = NULL")
        End Try
        Assert.Equal(38.5D, CDec(Cena))
    End Sub
End Class
