Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The helper procedures (Unv*.vb) the screens call behind a Konfig switch, each
''' through its screen as a user runs it, on the rows of seed/99w-unv4.sql (unit 5).
''' </summary>
<Collection("WTrgP")>
Public Class Unv4OpcTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)
    ''' <summary>The options a checklist of choices (IzborOpstChk) gets ticked before "Vo red".</summary>
    Private Cekiraj As Integer() = {}
    ''' <summary>A question whose text holds this gets No (KopceNE) instead of "Vo red".</summary>
    Private OdgovorNe As String = Nothing
    ''' <summary>The warehouse unit typed into the WMS unit choice (NorrelorOrg) before "Vo red".</summary>
    Private OrgWms As String = Nothing
    ''' <summary>The values typed into a choice of fields (Izbor) in their order before "Vo red".</summary>
    Private IzborVrednosti As String() = Nothing
    ''' <summary>What a user types into a dialog before it is answered (returns False for the ones it leaves).</summary>
    Private Popolni As Func(Of Form, Boolean) = Function(f) False

    ''' <summary>Printer is UrediTests' CUPS queue Labeli, which keeps each printed job in its spool.</summary>
    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Stampac = Printer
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

    ' Logs in, opens the menu code and hands its screen of type T to Akcija, as MaterijalTests does:
    ' the program's own dialogs (MsgKraj, Izbor) are answered "Vo red", message boxes are written
    ' down in Poraki and closed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            If IzborVrednosti IsNot Nothing AndAlso TypeOf f Is WTrgP.Izbor Then
                                Dim Polinja = Poleto(f).ToList()
                                For i As Integer = 0 To IzborVrednosti.Length - 1
                                    Polinja(i).Text = IzborVrednosti(i)
                                Next
                                f.DialogResult = DialogResult.Yes
                                Return
                            End If
                            If OrgWms IsNot Nothing AndAlso TypeOf f Is WTrgP.NorrelorOrg Then
                                CType(Objekt(f, "txtSifOe"), Control).Text = OrgWms
                                CType(Objekt(f, "cmdPrikazi"), Button).PerformClick()
                                Return
                            End If
                            If Popolni(f) Then Return
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            If TypeOf f Is WTrgP.IzborOpstChk Then
                                For Each c As WTrgP.OpstCheckBox In f.Controls.OfType(Of WTrgP.OpstCheckBox)()
                                    c.Checked = Cekiraj.Contains(c.KojPoRed)
                                Next
                            End If
                            Poraki.Add(If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f) & String.Join(" ", Natpisi(f)), String.Join(" ", Natpisi(f))))
                            If Da IsNot Nothing AndAlso OdgovorNe IsNot Nothing AndAlso Poraki.Last().Contains(OdgovorNe) Then Da = TryCast(Objekt(f, "KopceNE"), Button)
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

    Private Shared Function Poleto(ByVal c As Control) As IEnumerable(Of TextBox)
        Return c.Controls.Cast(Of Control)().OrderBy(Function(k) k.TabIndex).SelectMany(Function(k) If(TypeOf k Is TextBox, {CType(k, TextBox)}, Poleto(k)))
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
    ''' a-kartart with Konfig dalistil D and style 050001 "Kosula 5": "/" on the typed text "Kosul" in
    ''' the article field lists the styles of that name (sp_picklist_stilsifra: 050001 with its two
    ''' articles); Enter on it lists the style's articles (sp_picklist_artodstil) and Enter on the first
    ''' puts 050001 in the field. "/" on the selected code 050002 lists the articles of its style
    ''' (sp_picklist_artodstilart).
    ''' </summary>
    <Fact>
    Public Sub StilotGiNudiSvoiteArtikli()
        Dim Listi As New List(Of String), Izbran As String = "", Log As String = ""
        Izvrsi("UPDATE Konfig SET dalistil = 'D'")
        Izvrsi("INSERT INTO Stil (Sifra_Stil, ImeStil) VALUES ('050001', 'Kosula 5')")
        Try
            Log = Povici(Sub() Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-kartart", "", "", "", Nothing, Nothing)
                    Dim Art As TextBox = CType(SqlStandIn.Kontrola(m, "txtArt"), TextBox)
                    Dim Kosa = Sub() GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Art, New Object() {New KeyPressEventArgs("/"c)})
                    Art.Focus()
                    Art.Text = "Kosul"
                    Kosa()
                    Application.DoEvents()
                    Izbran = Art.Text
                    Art.Text = "050002"
                    Art.SelectAll()
                    Kosa()
                    Application.DoEvents()
                    m.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.IzvPreglPick Then
                        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(f, "dgIzv"), DataGrid)
                        Dim Tabela As DataTable = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().First().Row.Table
                        Listi.Add(String.Join(",", Tabela.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(0))).Select(Function(r) Convert.ToString(r(0)).Trim() & " " & Convert.ToString(r(1)).Trim())))
                        GetType(Form).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, New Object() {New KeyEventArgs(Keys.Enter)})
                    ElseIf Not f.IsMdiChild Then
                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                    End If
                End Sub))
        Finally
            Izvrsi("DELETE FROM Stil WHERE Sifra_Stil = '050001'")
            Izvrsi("UPDATE Konfig SET dalistil = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"050001 Kosula 5", "050001 Kosula 5 bela,050002 Kosula 5 sina", "050001 Kosula 5 bela,050002 Kosula 5 sina"}, Listi)
        Assert.Equal("050001", Izbran)
        Assert.Contains("EXEC sp_picklist_stilsifra @Prebaraj='Kosul'", Log)
        Assert.Contains("EXEC sp_picklist_artodstilart @Sifra_Art='050002'", Log)
    End Sub

    ''' <summary>
    ''' a-matdok in unit 5, which takes planned prices into its documents (OrgEd.Vleci_PlanskaC D): an
    ''' item of 050001 on an invoice dated today gets the planned price of its group GR05 in force, 64.50
    ''' (SP_DajPlanCenaZaArt; the 2023 price 60 no longer holds).
    ''' </summary>
    <Fact>
    Public Sub StavkataJaDobivaPlanskataCena()
        Dim PCena As String = "", Log As String = ""
        Log = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                OtvoriDokument(e, "5", "10", Nothing)
                Vnesi(e, Keys.Tab, "000501")
                CType(Objekt(e, "MatStavki", "txtSifraArt"), Control).Focus()
                Vnesi(e, Keys.Enter, "050001")
                PCena = CType(Objekt(e, "MatStavki", "txtPCena"), Control).Text
                Pritisni(e, Keys.Escape)
            End Sub))
        Assert.Contains("EXEC SP_DajPlanCenaZaArt @Sifra_Oe='5', @Sifra_Art='050001'", Log)
        Assert.Equal(64.5D, Decimal.Parse(PCena, Globalization.CultureInfo.InvariantCulture))
    End Sub
    ''' <summary>
    ''' a-matdok with Konfig DepozAmb_Dali T (the deposit packaging as the items' cost): an invoice of unit 5
    ''' with 12 of beer 050003, whose deposit group D05 has crate 050004 at 1.50 (SP_PodigniDepozAmb_Site),
    ''' is saved with the item's cost price 1.50.
    ''' </summary>
    <Fact>
    Public Sub DepozitotNaAmbalazataOdiVoTrosokot()
        Dim Broj As String = ""
        Izvrsi("UPDATE Konfig SET DepozAmb_Dali = 'T'")
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "5", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "000501")
                    VnesiStavki(e, "050003", "12", "80")
                    Pritisni(e, "cmdPotv")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET DepozAmb_Dali = NULL")
        End Try
        Assert.Equal(1.5D, Decimal.Parse(Vrednost("SELECT TrsCena FROM Stavr WHERE Sifra_OE = 5 AND Sifra_Dok = 10 AND Broj_Dok = " & Broj & " AND Sifra_Art = '050003'"), Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' a-devkalk with Konfig AzNPSSoKalk D: a calculation of unit 2 in EUR with 10 of 050005 at 2.50 EUR,
    ''' saved, makes 2.50 the article's purchase price (sp_PromeniNPSKatArt).
    ''' </summary>
    <Fact>
    Public Sub DeviznataKalkulacijaJaMenuvaNabavnataCena()
        Izvrsi("UPDATE Konfig SET AzNPSSoKalk = 'D'")
        Try
            VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
                Sub(e)
                    Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz 5", Nothing, Nothing, Nothing, "EUR")
                    SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                    Vnesi(e, Keys.Enter, "050005", "10", "2.5", Nothing)
                    Pritisni(e, "cmdPotv")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET AzNPSSoKalk = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal(2.5D, Decimal.Parse(Vrednost("SELECT Nabavna FROM KatArt WHERE Sifra_Art = '050005'"), Globalization.CultureInfo.InvariantCulture))
    End Sub
    ''' <summary>
    ''' a-katart, article 050003 open, F4 ("copy the declaration from an article"): the dialog offers the
    ''' article entered last that holds a declaration, 050006 (sp_Daj_Posl_Cepnat_Art).
    ''' </summary>
    <Fact>
    Public Sub DeklaracijataSeNudiOdPoslednotoDeklariranoArtikl()
        Dim Ponuden As String = "", Ime As String = ""
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-katart", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra", "050003")
                GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(m, New Object() {New KeyEventArgs(Keys.F4)})
                Application.DoEvents()
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.NorrelorKojArt Then
                    Ponuden = CType(f, WTrgP.NorrelorKojArt).txtArt.Text
                    Ime = CType(f, WTrgP.NorrelorKojArt).lblImeArt.Text
                ElseIf TypeOf f Is WTrgP.MsgKraj Then
                    ' Closing the screen: "yes".
                    Pritisni(f, "KopceDA")
                ElseIf Not f.IsMdiChild Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("050006", Ponuden)
        Assert.Equal("Kosula 5 deklarirana", Ime.Trim())
    End Sub
    ''' <summary>
    ''' a-kartart, F12 in the client field: the clients' list (frmMatic KOMINT, three columns) opens;
    ''' F4 there (the scan list's analysis, which reads four columns) leaves the list as it was.
    ''' </summary>
    <Fact>
    Public Sub F4VoListataNaKomintentiNePaga()
        Dim Lista As String() = Nothing, Greska As String = Nothing
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-kartart", "", "", "", Nothing, Nothing)
                Dim Kom As Control = SqlStandIn.Kontrola(m, "txtKomint")
                Kom.Focus()
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Kom, New Object() {New KeyEventArgs(Keys.F12)})
                Application.DoEvents()
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.frmMatic Then
                    Dim l = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                    Lista = Enumerable.Range(0, l.Items.Count).Select(Function(r) l.Items(r).SubItems(1).Text.Trim() & " " & l.Items(r).SubItems(2).Text.Trim()).Where(Function(t) t.Trim() <> "").ToArray()
                    Try
                        GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, New Object() {New KeyEventArgs(Keys.F4)})
                    Catch ex As Exception
                        Greska = ex.GetBaseException().Message
                    End Try
                ElseIf Not f.IsMdiChild Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Empty(Poraki)
        Assert.Null(Greska)
        Assert.Contains("000001 Kupuvac", Lista)
    End Sub
    ''' <summary>
    ''' a-kartart with Konfig tip_dozvorgart SIF (only the allowed articles) and group GR05 of unit 5
    ''' allowed the codes 050001 to 050003: "Kosula" typed in the article field and F12 lists the
    ''' allowed shirts 050001 and 050002, not 050006 (sp_PreglKatArtSamoDozvArt).
    ''' </summary>
    <Fact>
    Public Sub ListataNaArtikliGiDavaSamoDozvoleniteArtikli()
        Dim Lista As String() = Nothing, Log As String = ""
        Izvrsi("UPDATE Konfig SET tip_dozvorgart = 'SIF'")
        Izvrsi("INSERT INTO DozvOrgArt (Sif_GrOrg, Sifra_Od, Sifra_Do) VALUES ('GR05', '050001', '050003')")
        Try
            Log = Povici(Sub() Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-kartart", "", "", "", Nothing, Nothing)
                    Dim Art As Control = SqlStandIn.Kontrola(m, "txtArt")
                    Art.Focus()
                    Art.Text = "Kosula"
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Art, New Object() {New KeyEventArgs(Keys.F12)})
                    Application.DoEvents()
                    m.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.frmMatic Then
                        Dim l = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                        Lista = Enumerable.Range(0, l.Items.Count).Select(Function(r) l.Items(r).SubItems(1).Text.Trim() & " " & l.Items(r).SubItems(2).Text.Trim()).Where(Function(t) t.Trim() <> "").ToArray()
                    ElseIf TypeOf f Is WTrgP.MsgKraj Then
                        Pritisni(f, "KopceDA")
                    ElseIf Not f.IsMdiChild Then
                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                    End If
                End Sub))
        Finally
            Izvrsi("DELETE FROM DozvOrgArt WHERE Sif_GrOrg = 'GR05'")
            Izvrsi("UPDATE Konfig SET tip_dozvorgart = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PreglKatArtSamoDozvArt @Tip_DozvOrgArt='SIF', @strFiltri=", Log)
        Assert.Equal({"050001 Kosula 5 bela", "050002 Kosula 5 sina"}, Lista)
    End Sub
    ''' <summary>
    ''' a-profak with Konfig DM5 D: a new order of unit 5 to supplier 000501, "whole assortment" fills the
    ''' items with what the supplier delivers, 050005 at its list price 120 (sp_sm_asort_dob).
    ''' </summary>
    <Fact>
    Public Sub NarackataSePolniSoAsortimanotNaDobavuvacot()
        Dim Stavki As String() = Nothing, Log As String = ""
        Izvrsi("UPDATE Konfig SET DM5 = 'D'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "5", "10", Nothing)
                    Vnesi(e, Keys.Tab, "000501")
                    Pritisni(e, "cmdCelAsort")
                    Dim l = CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd)
                    Stavki = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("sifra_art", r).Trim()).Where(Function(t) t <> "").ToArray()
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET DM5 = NULL")
        End Try
        ' The assortment clears the order's "prices with VAT" box itself, which the box then refuses as
        ' a change of a locked option (Konfig DokCenaDozvDanOpc): the program's own notice.
        Assert.Equal({"Opc ne moze"}, Poraki)
        Assert.Contains("EXEC sp_sm_asort_dob @Sifra_Kup='000501', @Sifra_Oe='5'", Log)
        Assert.Equal({"050005"}, Stavki)
    End Sub
    ''' <summary>
    ''' a-matdok with Konfig MoraDaImaPlanCena D (every item needs a planned price) in unit 5, which takes
    ''' planned prices: an invoice with 050001, whose planned price is 64.50, is saved (SP_DajPlanCenaZaArt
    ''' answers @ImaZapis "D").
    ''' </summary>
    <Fact>
    Public Sub DokumentotSoPlanskaCenaSeZacuvuva()
        Dim Log As String = ""
        Izvrsi("UPDATE Konfig SET MoraDaImaPlanCena = 'D'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "5", "10", Nothing)
                    Vnesi(e, Keys.Tab, "000501")
                    VnesiStavki(e, "050001", "1", Nothing)
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET MoraDaImaPlanCena = NULL")
        End Try
        Assert.Contains("EXEC SP_DajPlanCenaZaArt @Sifra_Oe='5', @Sifra_Art='050001'", Log)
        Assert.Contains("@Sifra_art='050001', @Kolic=1,", Log)
    End Sub
    ''' <summary>
    ''' a-profak with Konfig DM5 D: order 8/10/1, linked with invoice 8/10/1, may not be changed: the
    ''' screen shows the reason sp_vm_moze_izm_nar gives (@Moze "N").
    ''' </summary>
    <Fact>
    Public Sub PovrzanataNarackaNeSeMenuva()
        Dim Log As String = ""
        Izvrsi("UPDATE Konfig SET DM5 = 'D'")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "8", "10", "1")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET DM5 = NULL")
        End Try
        Assert.Contains("EXEC sp_vm_moze_izm_nar @Sifra_Oe='8', @Sifra_Nar='10', @Broj_Nar='1'", Log)
        Assert.Contains(Poraki, Function(p) p.Contains("Narackata 8/10/1 e realizirana"))
    End Sub
    ''' <summary>
    ''' a-matdok with Konfig alt_sifri_kom_se_dozv D: client 000501 has its own code for 050001 only
    ''' (SifKupArt), so an item of 050002 on its invoice of unit 5 asks "Ne dog art kom"; answered No,
    ''' the item is refused and the invoice is saved with 050001 alone (SP_Dali_Ima_SifKupArt answers
    ''' @ImaArt "N", @ImaKup "D").
    ''' </summary>
    <Fact>
    Public Sub ArtiklotBezSifraNaKomintentotSeOdbiva()
        Dim Broj As String = ""
        Izvrsi("UPDATE Konfig SET alt_sifri_kom_se_dozv = 'D'")
        OdgovorNe = "Ne dog art kom"
        Try
            VoMaska(Of WTrgP.MaskDokr)("a-matdok",
                Sub(e)
                    OtvoriDokument(e, "5", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_dok").Text
                    Vnesi(e, Keys.Tab, "000501")
                    VnesiStavki(e, "050001", "1", Nothing)
                    Vnesi(e, Keys.Enter, "050002")
                    Pritisni(e, "cmdPotv")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET alt_sifri_kom_se_dozv = NULL")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Ne dog art kom"))
        Assert.Equal("1", Vrednost("SELECT COUNT(*) FROM Stavr WHERE Sifra_OE = 5 AND Sifra_Dok = 10 AND Broj_Dok = " & Broj & " AND Sifra_Art = '050001'"))
        Assert.Equal("0", Vrednost("SELECT COUNT(*) FROM Stavr WHERE Sifra_OE = 5 AND Sifra_Dok = 10 AND Broj_Dok = " & Broj & " AND Sifra_Art = '050002'"))
    End Sub
    ''' <summary>
    ''' a-pregkomint with the user-defined layout "Komintenti 5" (UDFIzv, seed/99w-unv4.sql; the list's own grid layout) chosen for
    ''' client 000501: the list's procedure gets the layout's extra parameter (sp_Daj_UDFStavki) and
    ''' the grid, titled by the layout, shows the client.
    ''' </summary>
    <Fact>
    Public Sub KomintentiSoKorisnickiIzvestaj()
        Dim Redovi As String() = Nothing, Naslov As String = ""
        Dim Log As String = Povici(Sub() Sql.VoEkran(Of WTrgP.PodgPregKomint)(Poraki, SqlStandIn.Meni("a-pregkomint"),
            Sub(p)
                Vnesi(p, "txtKomintOd", "000501")
                Vnesi(p, "txtKomintDo", "000501")
                Dim Izbor As ComboBox = CType(SqlStandIn.Kontrola(p, "cboUDF"), ComboBox)
                Izbor.Focus()
                Izbor.SelectedIndex = 1
                p.SelectNextControl(Izbor, True, True, True, True)
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Naslov = Izv.Text
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Not IsDBNull(r("Sifra_Kup"))).Select(Function(r) Convert.ToString(r("Sifra_Kup")) & " " & Convert.ToString(r("ImeKup"))).ToArray()
                Izv.Close()
            End Sub))
        Assert.Contains("EXEC sp_Daj_UDFStavki @XML='sp_PregledKomint'", Log)
        Assert.Matches("EXEC sp_PregledKomint [^\n]*@Komint_Od='000501'[^\n]*@KFPodN='N'", Log)
        Assert.Equal("Komintenti na edinica 5", Naslov)
        Assert.Equal({"000501 Kupuvac 5"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-magstavr with a custom paper size kept (CustomPaper: Konfig PecCustomPaperSize) and, for unit
    ''' 5's receipts (type 20) on this computer, printer Labeli (KonfLokPrn): the identification card of
    ''' the typed item (F5 with "identif. karticka" ticked) asks sp_DajPaperSizeKonfLokPrn and goes
    ''' to that printer.
    ''' </summary>
    <Fact>
    Public Sub IdentifikacionaKartickaOdiNaPecatacotNaKompjuterot()
        Dim Log As String = ""
        Dim Pred As String() = Directory.GetFiles(Stampac.Spool, "d*")
        ' The card printer is a queue of the tests' CUPS with its paper sizes (a PPD), as a real one has.
        Process.Start(New ProcessStartInfo("lpadmin", "-p Karticki -E -v file:/dev/null -P /usr/share/ppd/cupsfilters/Generic-PDF_Printer-PDF.ppd") With {.UseShellExecute = False}).WaitForExit()
        Izvrsi("INSERT INTO CustomPaper (Ime, Sirina, Visina) VALUES ('A5', 148, 210)")
        Izvrsi("INSERT INTO KonfLokPrn (Sifra_OE, Sifra_Dok, ImePC, PaperName, ImePrinter, BrKopii) VALUES (5, 20, '" & Environment.MachineName.ToLower() & "', 'A5', 'Karticki', 1)")
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(e)
                    Vnesi(e, "txtSifOETros", "5")
                    Vnesi(e, "txtSifDok", "20")
                    SqlStandIn.Kontrola(e, "txtBrDok").Focus()
                    Application.DoEvents()
                    Vnesi(e, "txtSifra_kup", "000501")
                    Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                    l.OdiNaRedicaKolona(1, "sifart")
                    SqlStandIn.Kontrola(e, "txtSifArt").Text = "050001"
                    l.OdiNaRedicaKolona(1, "kolic")
                    SqlStandIn.Kontrola(e, "txtKolic").Text = "2"
                    CType(Objekt(e, "chIdentifKart"), CheckBox).Checked = True
                    GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.F5)})
                    Application.DoEvents()
                End Sub))
        Finally
            Izvrsi("DELETE FROM KonfLokPrn WHERE Sifra_OE = 5")
            Izvrsi("DELETE FROM CustomPaper WHERE Ime = 'A5'")
        End Try
        Assert.Contains("EXEC sp_DajPaperSizeKonfLokPrn @Sifra_OE=5, @Sifra_dok=20", Log)
        Assert.Single(Directory.GetFiles(Stampac.Spool, "d*").Except(Pred))
    End Sub
    ''' <summary>
    ''' a-magstavr with Konfig poc_dat_whm10 (warehouse locations): unit 5 keeps 3 of 050001 at A-01,
    ''' lot L5-1, status 1 (seed/99w-unv4.sql); an outgoing document taking 4 from there, its warehouse
    ''' unit 5 chosen on saving, is refused: the stock there would be -1 (sp_DajWhmSost).
    ''' </summary>
    <Fact>
    Public Sub IzlezPovekeOdZalihataNaLokacijataSeOdbiva()
        Dim Log As String = ""
        Izvrsi("UPDATE Konfig SET poc_dat_whm10 = '2020-01-01'")
        OrgWms = "5"
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(e)
                    Vnesi(e, "txtSifOETros", "5")
                    Vnesi(e, "txtSifDok", "10")
                    SqlStandIn.Kontrola(e, "txtBrDok").Focus()
                    Application.DoEvents()
                    Vnesi(e, "txtSifra_kup", "000501")
                    Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                    l.OdiNaRedicaKolona(1, "sifart")
                    SqlStandIn.Kontrola(e, "txtSifArt").Text = "050001"
                    l.OdiNaRedicaKolona(1, "kolic")
                    SqlStandIn.Kontrola(e, "txtKolic").Text = "4"
                    l.OdiNaRedicaKolona(1, "lokac")
                    SqlStandIn.Kontrola(e, "txtLokac").Text = "A-01"
                    l.OdiNaRedicaKolona(1, "katstatus")
                    SqlStandIn.Kontrola(e, "txtKatStatus").Text = "1"
                    l.OdiNaRedicaKolona(1, "lot")
                    SqlStandIn.Kontrola(e, "txtLot").Text = "L5-1"
                    l.OdiNaRedicaKolona(1, "rokred")
                    SqlStandIn.Kontrola(e, "txtRokRed").Text = "271231"
                    l.OdiNaRedicaKolona(2, "sifart")
                    Application.DoEvents()
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET poc_dat_whm10 = NULL")
            OrgWms = Nothing
        End Try
        Assert.Contains("EXEC sp_DajWhmSost @sifra_oe='5', @sifra_art='050001', @LotBr='L5-1', @Lokac_ID='A-01', @Sifra_KatStatus='1'", Log)
        Assert.Contains(Poraki, Function(p) p.Contains("5/050001 Loc A-01") AndAlso p.Contains("-1.0000"))
        Assert.DoesNotContain("EXEC sp_ZacuvajMagStavr", Log)
    End Sub
    ''' <summary>
    ''' a-magstavr with Konfig poc_dat_whm10: a new outgoing document of unit 5 takes over client 000501's
    ''' order 5/10/9001 ("prevzemi naracka", seed/99w-unv4.sql); its item given location A-02, lot L5-2,
    ''' status 1 and expiry, saved (warehouse unit 5), the order is tied to the document (sp_Vrzi_Nar_Dokr).
    ''' </summary>
    <Fact>
    Public Sub NarackataPrevzemenaVoDokumentSeVrzuvaSoNego()
        Dim Log As String = "", Broj As String = ""
        Izvrsi("UPDATE Konfig SET poc_dat_whm10 = '2020-01-01'")
        OrgWms = "5"
        IzborVrednosti = {"5", "10", "9001"}
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskMagStavr)("a-magstavr",
                Sub(e)
                    Vnesi(e, "txtSifOETros", "5")
                    Vnesi(e, "txtSifDok", "10")
                    SqlStandIn.Kontrola(e, "txtBrDok").Focus()
                    Application.DoEvents()
                    Broj = SqlStandIn.Kontrola(e, "txtBrDok").Text.Trim()
                    Pritisni(e, Keys.Tab)
                    Pritisni(e, "cmdPrevzNar")
                    Dim l = CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd)
                    For Each p As String() In {({"lokac", "txtLokac", "A-02"}), ({"katstatus", "txtKatStatus", "1"}), ({"lot", "txtLot", "L5-2"}), ({"rokred", "txtRokRed", "271231"})}
                        l.OdiNaRedicaKolona(1, p(0))
                        SqlStandIn.Kontrola(e, p(1)).Text = p(2)
                    Next
                    l.OdiNaRedicaKolona(2, "sifart")
                    Application.DoEvents()
                    Pritisni(e, "cmdPotv")
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET poc_dat_whm10 = NULL")
            OrgWms = Nothing
            IzborVrednosti = Nothing
        End Try
        Dim DokrID As String = Vrednost("SELECT DokrID FROM Dokr WHERE Sifra_oe = 5 AND Sifra_dok = 10 AND Broj_dok = " & Broj)
        Assert.Empty(Poraki)
        Assert.Matches("EXEC sp_Vrzi_Nar_Dokr @DokrID=" & DokrID & ", @NarID=\d+", Log)
        Assert.Equal(DokrID, Vrednost("SELECT DokrID FROM Naracki WHERE Sifra_oe = 5 AND Sifra_nar = 10 AND Broj_nar = 9001"))
    End Sub

    ''' <summary>
    ''' a-nar_pat (order of a sales rep, rep 1001) with Konfig nar_po_asort_spec D and paknarsys D: in
    ''' unit 10, type 10, for client 100001, "po asortiman" with subgroup 100001 typed into the article
    ''' filter lists that subgroup's articles 100001 and 100002 (sp_filt_asort).
    ''' </summary>
    <Fact>
    Public Sub NarackataNaPatnikotSePolniOdFilterotNaArtikli()
        Dim Stavki As String() = Nothing, Log As String = ""
        Izvrsi("UPDATE Konfig SET nar_po_asort_spec = 'D', paknarsys = 'D'")
        Popolni = Function(f)
                      If TypeOf f Is WTrgP.Izbor AndAlso f.Controls.OfType(Of WTrgP.TugaSifra)().Any() Then
                          f.Controls.OfType(Of WTrgP.TugaSifra)().First().Text = "1001"
                          CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                          Return True
                      End If
                      If TypeOf f Is WTrgP.NasPanelFiltArt Then
                          SqlStandIn.Kontrola(f, "txtPodgrupa").Text = "100001"
                          CType(SqlStandIn.Kontrola(f, "cmdPotvrdi"), Button).PerformClick()
                          Return True
                      End If
                      Return False
                  End Function
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNarPat)("a-nar_pat",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "10", "10", Nothing)
                    Vnesi(e, Keys.Tab, "100001")
                    Pritisni(e, "cmdSpecAsort")
                    Dim l = CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd)
                    Stavki = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("sifra_art", r).Trim()).Where(Function(t) t <> "").ToArray()
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET nar_po_asort_spec = NULL, paknarsys = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Matches("EXEC sp_filt_asort @Sifra_Oe='10'.*@Sifra_Podg='100001'", Log)
        Assert.Equal({"100001", "100002"}, Stavki)
    End Sub

    ''' <summary>
    ''' a-nar_pat with Konfig paknarsys D and import_nar D (rep 1001, unit 10, type 10, client 100001):
    ''' taking over pro-forma 10/10/1 brings its item 100001 with the free stock of unit 10 (25 in
    ''' Stavr less 4 reserved) and the 4 reserved by the open pro-forma (sp_daj_zal_rez).
    ''' </summary>
    <Fact>
    Public Sub PrevzemenataProfakturaJaPokazuvaSlobodnataZaliha()
        Dim Zal As String = "", Rez As String = "", Log As String = ""
        Izvrsi("UPDATE Konfig SET paknarsys = 'D', import_nar = 'D', prof_prevz_oe = '10', prof_prevz_dok = '10'")
        Popolni = Function(f)
                      If Not TypeOf f Is WTrgP.Izbor Then Return False
                      Dim Polinja = f.Controls.OfType(Of TextBox)().OrderBy(Function(c) c.TabIndex).ToList()
                      Polinja.Last().Text = If(Polinja.Count = 1, "1001", "1")
                      CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                      Return True
                  End Function
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNarPat)("a-nar_pat",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "10", "10", Nothing)
                    Vnesi(e, Keys.Tab, "100001")
                    Pritisni(e, "cmdOdProfra")
                    Dim l = CType(Objekt(e, "MatStavki", "MojList"), WTrgP.NasLstEd)
                    Dim r = Enumerable.Range(1, l.BrojNaRedici).First(Function(i) l.Pole("sifra_art", i).Trim() = "100001")
                    Zal = l.Pole("zalx", r).Trim()
                    Rez = l.Pole("rezx", r).Trim()
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET paknarsys = NULL, import_nar = NULL, prof_prevz_oe = NULL, prof_prevz_dok = NULL")
        End Try
        ' Client 100001 already has the open pro-forma: the program's own question, answered yes.
        Assert.Equal({"Veke ima nar  (vkupno  1).  Da se prodolzi?"}, Poraki)
        Assert.Contains("EXEC sp_daj_zal_rez @Sifra_Oe='10', @Sifra_Art='100001'", Log)
        Assert.Equal("21", Zal)
        Assert.Equal("4", Rez)
    End Sub

    ''' <summary>
    ''' a-profak with Konfig DM5 D: a new order of unit 10, type 10, for client 100001 that takes over
    ''' pro-forma 10/10/1 and is saved stores its link with that pro-forma (sp_SM_ZacuvajDokNarVrski;
    ''' the screen never sets the link's kind, so it goes as "NEPOZNATA").
    ''' </summary>
    <Fact>
    Public Sub NarackataOdProfakturaJaZacuvuvaVrskata()
        Dim Broj As String = "", Log As String = "", Vrska As String = ""
        Izvrsi("UPDATE Konfig SET DM5 = 'D', prof_prevz_oe = '10', prof_prevz_dok = '10'")
        Popolni = Function(f)
                      If Not TypeOf f Is WTrgP.Izbor Then Return False
                      f.Controls.OfType(Of TextBox)().OrderBy(Function(c) c.TabIndex).Last().Text = "1"
                      CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                      Return True
                  End Function
        Try
            Log = Povici(Sub() VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    Vnesi(e, Keys.Tab, "10", "10", Nothing)
                    Broj = SqlStandIn.Kontrola(e, "txtBroj_nar").Text.Trim()
                    Vnesi(e, Keys.Tab, "100001")
                    Pritisni(e, "cmdOdProfra")
                    Pritisni(e, "cmdPotv")
                End Sub))
            Vrska = Vrednost("SELECT v.TipVrska FROM SM_DokNarVrski v JOIN Naracki o ON o.NarID = v.NarID_Orig JOIN Naracki r ON r.NarID = v.NarID_Real " &
                             "WHERE o.Sifra_oe = 10 AND o.Sifra_nar = 10 AND o.Broj_nar = 1 AND r.Sifra_oe = 10 AND r.Sifra_nar = 10 AND r.Broj_nar = " & Broj)
        Finally
            Izvrsi("UPDATE Konfig SET DM5 = NULL, prof_prevz_oe = NULL, prof_prevz_dok = NULL")
            ' The saved order goes again, so that the pro-forma stays client 100001's only open order.
            Izvrsi("DELETE FROM SM_DokNarVrski WHERE NarID_Real IN (SELECT NarID FROM Naracki WHERE Sifra_oe = 10 AND Broj_nar <> 1)")
            Izvrsi("DELETE FROM StaNaracki WHERE NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = 10 AND Broj_nar <> 1)")
            Izvrsi("DELETE FROM Naracki WHERE Sifra_oe = 10 AND Broj_nar <> 1")
        End Try
        Assert.Contains("EXEC sp_SM_ZacuvajDokNarVrski @TipVrska='NEPOZNATA'", Log)
        Assert.Equal("NEPOZNATA", Vrska)
    End Sub
End Class
