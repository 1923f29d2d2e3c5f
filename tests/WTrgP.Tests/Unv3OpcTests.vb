Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The helper procedures (Unv*.vb) the screens call behind a Konfig switch, each
''' through its screen as a user runs it, on the rows of seed/99t-unv3.sql (unit 45).
''' </summary>
<Collection("WTrgP")>
Public Class Unv3OpcTests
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

    Private Shared Sub Odberi(ByVal Ekran As Form, ByVal Ime As String, ByVal Sifra As String)
        Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(Ekran, Ime), ComboBox)
        Lista.Focus()
        Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(s) s.Sifra.Trim() = Sifra)
        Ekran.SelectNextControl(Lista, True, True, True, True)
    End Sub

    ''' <summary>
    ''' a-katart with Konfig DM5 D: a new article's code is ensured on saving (SP_Art_Obezb_Art); when
    ''' 450010, typed while free, is taken meanwhile, the article gets the next free code, 450012 (450011
    ''' taken too), which the program says and puts in the code field (the save then asks for the
    ''' installation's further required fields).
    ''' </summary>
    <Fact>
    Public Sub NovArtiklGoDobivaSlobodnaSifra()
        Dim Log As String = "", Sifra As String = ""
        Izvrsi("UPDATE Konfig SET DM5 = 'D'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskArt)("a-katart",
                Sub(m)
                    Vnesi(m, "txtSifra", "450010")
                    Vnesi(m, "txtIme", "Artikl 45 nov")
                    Odberi(m, "lstSifTar", "002")
                    Vnesi(m, "txtEdM", "kom")
                    Vnesi(m, "txtMatUsl", "M")
                    Odberi(m, "lstSifPodg", "000001")
                    Izvrsi("INSERT INTO KatArt (Sifra_Art, ImeArt) VALUES ('450010', 'Drug korisnik'), ('450011', 'Drug korisnik')")
                    Pritisni(m, "cmdPotv")
                    Sifra = SqlStandIn.Kontrola(m, "txtSifra").Text
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET DM5 = NULL")
            Izvrsi("DELETE FROM KatArt WHERE Sifra_Art IN ('450010', '450011')")
        End Try
        Assert.Contains("EXEC SP_Art_Obezb_Art @sifra_art='450010'", Log)
        Assert.Equal("450012", Sifra)
        Assert.Contains(Poraki, Function(p) p.Contains("450012"))
    End Sub
    ''' <summary>
    ''' a-matdok with the stock of another database (Konfig ZalOdDrugaBaza_Dok, for unit 45 here and
    ''' unit 45 there: sp_Lanvenex_Zal_Druga_Baza) and the second stock shown (ZalOdDrugaBazaPrik D,
    ''' ff_zal_altsif): article 450001 shows its 12 pieces plus the 12 there, and as "Zal2" the 17 of
    ''' its alternative code A4501 (its own 12 and 450002's 5); F9 opens its card with the stock of unit group GR45 (Konfig
    ''' def_grupa_org, SP_lanvenex_zal_gr), 12.
    ''' </summary>
    <Fact>
    Public Sub StavkataPokazuvaZalihaOdDrugaBaza()
        Dim Zaliha As String = "", Zal2 As String = "", Karta As String = ""
        Izvrsi("UPDATE Konfig SET ZalOdDrugaBaza_Dok = 'wtrg', ZalOdDrugaBaza_Oe_Ovde = '45', ZalOdDrugaBaza_Oe_Tamu = '45', ZalOdDrugaBazaPrik = 'D', def_grupa_org = 'GR45'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "45", "10", Nothing)
                    Vnesi(e, Keys.Tab, "004501")
                    CType(Objekt(e, "MatStavki", "txtSifraArt"), Control).Focus()
                    Vnesi(e, Keys.Enter, "450001")
                    Zaliha = CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd).Pole("zaliha", 1)
                    Zal2 = CType(Objekt(e, "MatStavki", "lbltxtZal2"), Control).Text
                    ' F9: the item's card, with the stock of the unit group beside it.
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.F9)})
                    Application.DoEvents()
                    Karta = String.Join("|", Application.OpenForms.OfType(Of WTrgP.IzvPreglMater)().Select(Function(f) f.lblSpecInfo.Text))
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET ZalOdDrugaBaza_Dok = NULL, ZalOdDrugaBaza_Oe_Ovde = NULL, ZalOdDrugaBaza_Oe_Tamu = NULL, ZalOdDrugaBazaPrik = NULL, def_grupa_org = NULL")
        End Try
        Assert.Equal(24D, Decimal.Parse(Zaliha, Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("17", Zal2)
        Assert.EndsWith("  12.0000", Karta)
    End Sub
    ''' <summary>
    ''' a-kartart by purchase prices on screen for unit 45: the card of 450001 names its current
    ''' purchase price, the unit's last receipt price of 80 less its 10 % (SP_lanvenex_nabavni), in its
    ''' grid (sp_stavr_kart_art_nab.xml).
    ''' </summary>
    <Fact>
    Public Sub KarticataJaPokazuvaTekovnataNabavnaCena()
        Dim Opis As String = ""
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "45")
                Vnesi(p, "txtArt", "450001")
                CType(SqlStandIn.Kontrola(p, "optNabCeni"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Application.DoEvents()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Opis = Convert.ToString(Objekt(Izv, "gAvtor"))
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("Tek nabcena : 72.0000", Opis)
    End Sub
    ''' <summary>
    ''' a-matdok in unit 45, which keeps purchase prices by FIFO, with Konfig nabceni_odma_presm D: an
    ''' invoice of 15 pieces of 450003 is saved with the FIFO purchase price 75.6 (12 x 72 + 3 x 90,
    ''' SP_SrediNabCeniPoDok).
    ''' </summary>
    <Fact>
    Public Sub FakturataDobivaNabavnaCenaPoFifo()
        Dim Broj As String = ""
        Izvrsi("UPDATE Konfig SET nabceni_odma_presm = 'D'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "45", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "004501")
                    VnesiStavki(e, "450003", "15", "100")
                    Pritisni(e, "cmdPotv")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET nabceni_odma_presm = NULL")
        End Try
        Assert.Equal(75.6D, Decimal.Parse(Vrednost("SELECT NabCena FROM Stavr WHERE Sifra_OE = 45 AND Sifra_Dok = 10 AND Broj_Dok = " & Broj & " AND Sifra_Art = '450003'"), Globalization.CultureInfo.InvariantCulture))
    End Sub
    ''' <summary>
    ''' a-profak with Konfig DM5 D: an item's quantity is rounded to the multiple the article is ordered
    ''' in (SP_ArtKod_Detali_I_Cen): 450004 x 8 becomes 6; 450005, whose ordering period is over, is
    ''' refused. With order type 10 in Konfig tipnar_nedeli_prik the item shows what client 004501
    ''' bought of it in each of the last four weeks (sp_sm_asort_prod4): 4 and 7.
    ''' </summary>
    <Fact>
    Public Sub NarackataGoZaokruzuvaKolicestvoto()
        Dim Kolic As String = "", Log As String = "", Nedeli As String = ""
        Izvrsi("UPDATE Konfig SET DM5 = 'D', tipnar_nedeli_prik = '10'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "45", "10", Nothing)
                    Vnesi(e, Keys.Tab, "004501")
                    CType(Objekt(e, "MatStavki", "txtSifraArt"), Control).Focus()
                    Vnesi(e, Keys.Enter, "450004", "8")
                    Kolic = CType(Objekt(e, "MatStavki", "txtKolic"), Control).Text
                    Nedeli = String.Join(",", {"txtSifBoja", "lblImeBoja", "txtSifVel", "lblImeVel"}.Select(Function(k) CType(Objekt(e, "MatStavki", k), Control).Text))
                    Pritisni(e, Keys.Escape)
                    CType(Objekt(e, "MatStavki", "txtSifraArt"), Control).Focus()
                    Vnesi(e, Keys.Enter, "450005", "5")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET DM5 = NULL, tipnar_nedeli_prik = NULL")
        End Try
        Assert.Equal("6", Kolic)
        Assert.Equal("4,7,0,0", Nedeli)
        Assert.Contains("EXEC SP_ArtKod_Detali_I_Cen @Sifra_Oe='45', @Nom=NULL, @Sifra_Art='450005'", Log)
        Assert.Contains(Poraki, Function(p) p.Contains("(kod:21)"))
    End Sub
    ''' <summary>
    ''' a-profak: order 45/10/4501 holds only 450001, but the warehouse also scanned 450002 for it, so
    ''' saving it is refused with that article named (sp_ProvRazlSkenArtPoNar).
    ''' </summary>
    <Fact>
    Public Sub NarackaBezSkeniranArtiklNeSeZacuvuva()
        Dim Log As String = Povici(Sub() VoMaska(Of WTrgP.MaskNar)("a-profak",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                Vnesi(e, Keys.Tab, "45", "10", "4501")
                Pritisni(e, "cmdPotv")
            End Sub))
        Assert.Contains("EXEC sp_ProvRazlSkenArtPoNar @NarID=", Log)
        Assert.Contains(Poraki, Function(p) p.Contains("450002"))
        Assert.DoesNotContain("EXEC SP_IzmeniNaracki", Log)
    End Sub
End Class
