Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The helper procedures (Unv*.vb) the document screens call, most behind a Konfig switch,
''' each through its screen as a user runs it, on the rows of seed/99n-unv2.sql (unit 76).
''' </summary>
<Collection("WTrgP")>
Public Class Unv2OpcTests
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

    ''' <summary>
    ''' a-matdok in unit 76, which gives three discounts, with Konfig kolicrabat_raspr D: the share of
    ''' the quantity-discount articles in the invoice (760001, KolicRabTip K: 2000 of 5000) becomes every
    ''' item's quantity discount, 40 % (SP_DajKolicRabTip); with kolicuslceni D and the payment term
    ''' within kolicuslcenirok, 760001 gets its price for 20 pieces, 90 (sp_DajKolicUslCeniArt,
    ''' sp_DajKolicUslCena); past that term, the client's ordinary price, 100 (sp_SrvKom_Daj_Cena).
    ''' </summary>
    <Fact>
    Public Sub KolicinskiCeniIRabatNaFakturata()
        Dim Prva As String = "", Vtora As String = ""
        Izvrsi("UPDATE Konfig SET kolicrabat_raspr = 'D', KolicRabat_Raspr_Max = 100, kolicuslceni = 'D', kolicuslcenirok = 30")
        Try
            Prva = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007601")
                    VnesiStavki(e, "760001", "20", "100", "760002", "30", "100")
                    Pritisni(e, "cmdPotv")
                End Sub))
            Izvrsi("UPDATE Konfig SET kolicrabat_raspr = NULL, kolicuslcenirok = -1")
            Vtora = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007601")
                    VnesiStavki(e, "760001", "20", "95")
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET kolicrabat_raspr = NULL, KolicRabat_Raspr_Max = NULL, kolicuslceni = NULL, kolicuslcenirok = NULL")
        End Try
        Assert.Contains("@Sifra_art='760001', @Kolic=20, @DokCena=90,", Prva)
        Assert.Contains("@Sifra_art='760002', @Kolic=30, @DokCena=100.00,", Prva)
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(Prva, "EXEC sp_ZacuvajStavr [^\n]*@Uces=40.00,").Count)
        Assert.Contains(Poraki, Function(p) p.Contains("Stavena cena 90 na artikl 760001 Artikl 76"))
        Assert.Contains("@Sifra_art='760001', @Kolic=20, @DokCena=100,", Vtora)
        Assert.Contains(Poraki, Function(p) p.Contains("Vratena cena 100 na artikl 760001 Artikl 76"))
    End Sub
    ''' <summary>
    ''' a-matdok with discounts by article group (Konfig RabatPoPodelArt D) in unit 76 with quantity
    ''' conditions (OrgEd KolicUslRabat D): client 007602 of type 76 gets the base discount of its type
    ''' on article group 76, 7 % (sp_NajdiOsnRabatSoPodelArt), beside the quantity discount.
    ''' </summary>
    <Fact>
    Public Sub OsnovenRabatPoGrupaNaArtiklotITipotNaKupuvacot()
        Dim Log As String = ""
        Izvrsi("UPDATE Konfig SET RabatPoPodelArt = 'D', PodelArtZaRabat = 'P'")
        Izvrsi("UPDATE OrgEd SET KolicUslRabat = 'D' WHERE Sifra_OE = 76")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007602")
                    VnesiStavki(e, "760003", "20", "100")
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET RabatPoPodelArt = NULL, PodelArtZaRabat = NULL")
            Izvrsi("UPDATE OrgEd SET KolicUslRabat = NULL WHERE Sifra_OE = 76")
        End Try
        ' 20 packs: the general quantity range of 10 to 49, 2 %; and type 76's 7 % on group 76.
        Assert.Contains("@Sifra_art='760003', @Kolic=20,", Log)
        Assert.Contains("@UcesOsn=700, @UcesKol=200,", Log)
    End Sub
    ''' <summary>
    ''' a-matdok with the commercial conditions giving the discount (Konfig TipCen XKR: by client, the
    ''' discount; tipcenrab D: the subgroup's first): client 007601's discount on the article's
    ''' subgroup (SP_Fix_DajRabatOdCenPoPodgr), unless it has one on the article itself
    ''' (SP_Fix_ImaTocniUsloviKomintArt), else its dated condition on the article (SP_Fix_DajCenaZaDatum);
    ''' with usl_ceni_fix_map's sixth letter R, client 007602's type's discount on the subgroup
    ''' (sp_DajRabatZaTipKupDelPodg).
    ''' </summary>
    <Fact>
    Public Sub RabatotSeZemaOdKomercijalniteUsloviNaKupuvacot()
        Dim Prva As String = "", Vtora As String = ""
        Izvrsi("UPDATE Konfig SET TipCen = 'XKR', tipcenrab = 'D'")
        Try
            Prva = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007601")
                    VnesiStavki(e, "760001", "1", "100", "760002", "1", "100", "760003", "1", "100")
                    Pritisni(e, "cmdPotv")
                End Sub))
            Izvrsi("UPDATE Konfig SET TipCen = NULL, tipcenrab = NULL, usl_ceni_fix_map = 'XXXXXR'")
            Vtora = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007602")
                    VnesiStavki(e, "760003", "1", "100")
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET TipCen = NULL, tipcenrab = NULL, usl_ceni_fix_map = NULL")
        End Try
        ' 760001: the client's own 6 % on the article over 4 % on its subgroup; 760002: the subgroup's 4 %;
        ' 760003: no subgroup row, the client's 5 % on the article.
        Assert.Contains("@Sifra_art='760001', @Kolic=1, @DokCena=100.00,", Prva)
        Assert.Matches("@Sifra_art='760001'[^\n]*@Uces=6.0000,", Prva)
        Assert.Matches("@Sifra_art='760002'[^\n]*@Uces=4.0000,", Prva)
        Assert.Matches("@Sifra_art='760003'[^\n]*@Uces=5.0000,", Prva)
        ' Client 007602 of type 76: its type's 3 % on subgroup 000002.
        Assert.Matches("@Sifra_art='760003'[^\n]*@Uces=3.0000,", Vtora)
    End Sub
    ''' <summary>
    ''' a-matdok proposing the last prices: with Konfig spec_grp_cen_kom P (tend_ceni_mat I) an invoice
    ''' to client 007601 proposes its last sale price of 760004, 111 (sp_PoslProdCenaZaKup); with
    ''' Dom_Kalk_PoslNab D a receipt proposes the unit's last domestic purchase price, 70 (SP_PoslDomCena).
    ''' </summary>
    <Fact>
    Public Sub PosledniteCeniSePredlagaatNaStavkata()
        Dim Prva As String = "", Vtora As String = ""
        Izvrsi("UPDATE Konfig SET spec_grp_cen_kom = 'P', tend_ceni_mat = 'I', Dom_Kalk_PoslNab = 'D'")
        Try
            Prva = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "10", Nothing)
                    Vnesi(e, Keys.Tab, "007601")
                    VnesiStavki(e, "760004", "1", Nothing)
                    Pritisni(e, "cmdPotv")
                End Sub))
            Vtora = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "20", Nothing)
                    Vnesi(e, Keys.Tab, "007601")
                    VnesiStavki(e, "760004", "1", Nothing)
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET spec_grp_cen_kom = NULL, tend_ceni_mat = NULL, Dom_Kalk_PoslNab = NULL")
        End Try
        ' The price left as proposed: 111 of invoice 76/10/7599; 70 of receipt 76/20/7600.
        Assert.Contains("@Sifra_art='760004', @Kolic=1, @DokCena=111.00,", Prva)
        Assert.Contains("@Sifra_art='760004', @Kolic=1, @DokCena=70.00,", Vtora)
    End Sub
    ''' <summary>
    ''' a-matdok with the price configuration of the document types (Konfig konf_i_ceni D): a receipt
    ''' of unit 76, whose combination a-konfceni does not allow, is refused ("nedkomb"); an invoice,
    ''' without a row, opens (SP_NajdiKonfCeni).
    ''' </summary>
    <Fact>
    Public Sub KonfiguracijataNaCeniNeDozvoluvaKombinacija()
        Dim Prva As String = ""
        Izvrsi("UPDATE Konfig SET konf_i_ceni = 'D'")
        Izvrsi("INSERT INTO KonfCeni (sifra_dok, sifra_oe, sifra_prim, dalimoze, kojacena, kojacenam, vlezicena, vlezicena1) VALUES (20, 76, 0, 'N', '', '', 'D', 'D')")
        Try
            Prva = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "76", "20", Nothing)
                    Pritisni(e, "cmdPonisti")
                    OtvoriDokument(e, "76", "10", Nothing)
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET konf_i_ceni = NULL")
            Izvrsi("DELETE FROM KonfCeni WHERE sifra_oe = 76")
        End Try
        Assert.Contains("EXEC SP_NajdiKonfCeni @sifra_dok=20, @sifra_oe=76, @sifra_prim=0,", Prva)
        Assert.Contains("EXEC SP_NajdiKonfCeni @sifra_dok=10, @sifra_oe=76, @sifra_prim=0,", Prva)
        ' Only the receipt's combination is refused.
        Assert.Equal(1, Poraki.Where(Function(p) p.Contains("Nedkomb")).Count())
    End Sub
End Class
