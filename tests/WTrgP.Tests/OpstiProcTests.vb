Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' What the common procedures the screens call on their way give a user: an item's tariff from its
''' article (sp_Pregl_Katart_Kratok, sp_PodigniTarifa), the account and supplier lists of the
''' reports' filters (sp_ListBoxKta, sp_DajDobavuvaci), the names of the chosen units in a
''' report's header (sp_VratiIminja) and the stock an order group keeps reserved (SP_sonar), opened
''' from their menu codes against the SQL Server stand-in.
''' </summary>
<Collection("WTrgP")>
Public Class OpstiProcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ' Logs in, opens the menu code and hands its screen of type T to Akcija, then closes it. The
    ' program's own dialogs are answered "Vo red" (KopceDA), message boxes are closed; each is
    ' written down in Poraki.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As PropertyInfo = f.GetType().GetProperty("KopceDA", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                            Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                            If Da IsNot Nothing Then CType(Da.GetValue(f, Nothing), Button).PerformClick() Else f.Close()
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

    ' Types each value into the field that has the focus and presses Taster after it (Tab moves on,
    ' Enter reaches the field's KeyDown).
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Taster As Keys, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            If Taster = Keys.Tab Then
                Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
            Else
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Taster)})
            End If
            Application.DoEvents()
        Next
    End Sub

    ' The texts of a filter list as the screen shows them.
    Private Shared Function Lista(ByVal Ekran As Form, ByVal Ime As String) As String()
        Dim l As CheckedListBox = CType(SqlStandIn.Kontrola(Ekran, Ime), CheckedListBox)
        Return l.Items.Cast(Of Object)().Select(Function(x) l.GetItemText(x)).ToArray()
    End Function

    ' A field or property the program keeps private (in the object's type or a base type).
    Private Shared Function Del(ByVal Obj As Object, ByVal Ime As String) As Object
        Dim Tip As Type = Obj.GetType()
        Do
            Dim p As PropertyInfo = Tip.GetProperty(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(Obj, Nothing)
            Dim f As FieldInfo = Tip.GetField(Ime, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(Obj)
            Tip = Tip.BaseType
        Loop
    End Function

    <Fact>
    Public Sub StavkataGoZemaDanokotNaArtiklot()
        Dim OdArtikl As String = "", Vnesen As String = ""
        ' A currency calculation of unit 2 (as MenadzmentTests types it): article 001001 brings its
        ' tariff 002 at 5 %; the tariff 001 typed over it shows 18 %.
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Vnesi(e, Keys.Tab, "2", Nothing, Nothing, Nothing, Nothing, "uvoz", Nothing, Nothing, Nothing, "EUR")
                SqlStandIn.Kontrola(e, "txtSifArt").Focus()
                Vnesi(e, Keys.Enter, "1001")
                OdArtikl = SqlStandIn.Kontrola(e, "txtDSifTar").Text & " " & SqlStandIn.Kontrola(e, "lblDPOsn").Text
                SqlStandIn.Kontrola(e, "txtDSifTar").Focus()
                Vnesi(e, Keys.Tab, "001")
                Vnesen = SqlStandIn.Kontrola(e, "txtDSifTar").Text & " " & SqlStandIn.Kontrola(e, "lblDPOsn").Text
            End Sub)
        Assert.Equal("002 5", OdArtikl)
        Assert.Equal("001 18", Vnesen)
        Assert.Contains("EXEC sp_Pregl_Katart_Kratok @sifra_art='001001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FilteriteGiNudatKontataIDobavuvacite()
        Dim Specif As String() = Nothing, Kup As String() = Nothing, Dob As String() = Nothing, Popis As String() = Nothing
        ' The clients' specification lists the clients' and suppliers' accounts, the compensation
        ' analysis splits them into its two lists, the stock by stocktaking lists the articles'
        ' supplier.
        VoMaska(Of WTrgP.PodgSpecKom)("a-specifkup", Sub(p) Specif = Lista(p, "lstKonta"))
        VoMaska(Of WTrgP.PodgZaKompenz)("a-anal_komp",
            Sub(p)
                Kup = Lista(p, "lstKonta")
                Dob = Lista(p, "lstKontaDob")
            End Sub)
        VoMaska(Of WTrgP.PodgPopis)("a-zaliha_popis", Sub(p) Popis = Lista(p, "lstDob"))
        ' Unit 30's account of foreign-currency claims (12030, seed/99zz-param13.sql) is left out.
        Assert.Equal({"(1200) Pobaruvanja od kupuvaci", "(2200) Obvrski kon dobavuvaci"}, Specif.Where(Function(k) Not k.StartsWith("(12030)")).ToArray())
        Assert.Equal({"(1200) Pobaruvanja od kupuvaci"}, Kup.Where(Function(k) Not k.StartsWith("(12030)")).ToArray())
        Assert.Equal({"(2200) Obvrski kon dobavuvaci"}, Dob)
        ' The other seeds' units add suppliers of their own (008901, 009901 ...): only the first seed's codes count.
        Assert.Equal({"(000002) Dobavuvac"}, Popis.Where(Function(p) p.StartsWith("(0000")).ToArray())
    End Sub

    <Fact>
    Public Sub IzvestajotGoImenuvaOdbranataEdinica()
        Dim Zaglavie As String = ""
        ' The price list with stock of unit 47 on 20.3.2024 names the unit in its header.
        VoMaska(Of WTrgP.PodgCenSoZal)("a-cen_so_zal",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "47"
                CType(SqlStandIn.Kontrola(p, "chNaDatum"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 20)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer As Control = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Zaglavie = String.Join(vbLf, Viewer.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                Izv.Close()
            End Sub)
        Assert.Contains("EXEC sp_VratiIminja @Sifri='47', @ImeTabela='Orged'", Sql.Log())
        Assert.Contains("Izvestai PP", Zaglavie)
    End Sub

    <Fact>
    Public Sub NarackataGoPokazuvaRezerviranotoVoGrupata()
        Dim Rezervirano As String = ""
        ' A buyer's order of unit 73 (type 55, of no sub-type: order group 3): 001001 shows the 7
        ' that unit 73's open order of type 73, of group 3, keeps reserved (seed 98zi).
        VoMaska(Of WTrgP.MaskNar)("a-nar_prod",
            Sub(n)
                For Each Pole As String() In {New String() {"txtSifra_oe", "73"}, New String() {"txtSifra_nar", "55"}, New String() {"txtBroj_nar", Nothing}, New String() {"txtSifra_kup", "000001"}}
                    SqlStandIn.Kontrola(n, Pole(0)).Focus()
                    If Pole(1) IsNot Nothing Then SqlStandIn.Kontrola(n, Pole(0)).Text = Pole(1)
                Next
                Dim Stavki As Object = Del(n, "MatStavki")
                CType(Del(Stavki, "MojList"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "sifra_art")
                Dim Art As Control = CType(Del(Stavki, "txtSifraArt"), Control)
                Art.Text = "001001"
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Art, New Object() {New KeyEventArgs(Keys.Enter)})
                Application.DoEvents()
                Rezervirano = CType(Del(Stavki, "lblTekRez"), Label).Text
            End Sub)
        Assert.Contains("EXEC SP_sonar @sifra_art='001001', @sifra_oe=73, @sifra_grnar=3", Sql.Log())
        Assert.Equal("7", Rezervirano)
    End Sub
    <Fact>
    Public Sub NarackataGoPokazuvaRezerviranotoVoDveEdinici()
        Dim Rezervirano As String = ""
        ' Konfig grpzalnar1 73 and grpzalnar2 93: a buyer's order of unit 93 (type 55, group 3) shows
        ' for 001001 the 7 that unit 73's open order keeps reserved, over both units.
        Dim Izvrsi = Sub(Tekst As String)
                         Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
                               k As New SqlClient.SqlCommand(Tekst, v)
                             v.Open()
                             k.ExecuteNonQuery()
                         End Using
                     End Sub
        Izvrsi("UPDATE Konfig SET grpzalnar1 = '73', grpzalnar2 = '93'")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-nar_prod",
                Sub(n)
                    For Each Pole As String() In {New String() {"txtSifra_oe", "93"}, New String() {"txtSifra_nar", "55"}, New String() {"txtBroj_nar", Nothing}, New String() {"txtSifra_kup", "000001"}}
                        SqlStandIn.Kontrola(n, Pole(0)).Focus()
                        If Pole(1) IsNot Nothing Then SqlStandIn.Kontrola(n, Pole(0)).Text = Pole(1)
                    Next
                    Dim Stavki As Object = Del(n, "MatStavki")
                    CType(Del(Stavki, "MojList"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "sifra_art")
                    Dim Art As Control = CType(Del(Stavki, "txtSifraArt"), Control)
                    Art.Text = "001001"
                    GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Art, New Object() {New KeyEventArgs(Keys.Enter)})
                    Application.DoEvents()
                    Rezervirano = CType(Del(Stavki, "lblTekRez"), Label).Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET grpzalnar1 = NULL, grpzalnar2 = NULL")
        End Try
        Assert.Contains("EXEC SP_sonar2org @sifra_art='001001', @sifra_oe=73, @sifra_oe2=93, @sifra_grnar=3", Sql.Log())
        Assert.Equal("7", Rezervirano)
    End Sub
End Class
