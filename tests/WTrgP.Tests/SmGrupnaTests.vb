Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' a-sm-cenartprod's sales prices on the stand-in's rows of seed/98ze-smgrupna.sql (unit 69): the
''' group change (Konfig SmProd_Grupna D) of layout 69's articles 690001 and 690002, the terms of
''' 690003's supplier on the price tab, and the tabular screen (Konfig DM5 D) saving 690004's price;
''' a promotion with unit 93's articles of seed/99h-bazalz.sql.
''' </summary>
<Collection("WTrgP")>
Public Class SmGrupnaTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Kazani As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Runs SQL text on the stand-in, as the operator.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Types into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Brings a tab of the screen to the front.</summary>
    Private Shared Sub Tab(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, "MojTabCel"), TabControl).SelectedTab = CType(SqlStandIn.Kontrola(Ekran, Ime), TabPage)
    End Sub

    ''' <summary>Opens a-sm-cenartprod with SmProd_Grupna D (read as the screen is built), then sets it back.</summary>
    Private Sub SoGrupna(ByVal Akcija As Action(Of WTrgP.ObrSMCenArtProdGen))
        Izvrsi("UPDATE Konfig SET SmProd_Grupna = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrSMCenArtProdGen)(Poraki, SqlStandIn.Meni("a-sm-cenartprod"), Akcija)
        Finally
            Izvrsi("UPDATE Konfig SET SmProd_Grupna = NULL")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the program, opens a-sm-cenartprod and runs Akcija on the screen of type T it opens in
    ''' the main window. One timer answers every window that comes up meanwhile, so that none is
    ''' taken by another timer first: the price list choice (frmSelektCena) by clicking Kopce on it
    ''' (after the Tick, in which Mono runs no other Tick of it); the program's messages (MsgKopce)
    ''' go to Kazani by their text, any other window to Poraki by its type and text; both closed.
    ''' </summary>
    Private Sub VoCeni(Of T As Form)(ByVal Kopce As String, ByVal Akcija As Action(Of T))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Videni As New List(Of Form)
                Using Tajmer As New Timer With {.Interval = 50}
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x)).ToList()
                                Videni.Add(f)
                                If TypeOf f Is WTrgP.frmSelektCena Then
                                    f.BeginInvoke(New Action(Sub() Klikni(f, Kopce)))
                                ElseIf TypeOf f Is WTrgP.MsgKopce Then
                                    Kazani.Add(SqlStandIn.Kontrola(f, "lblPoraka").Text)
                                    f.Close()
                                Else
                                    Poraki.Add(f.GetType().Name & SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            Next
                        End Sub
                    Tajmer.Start()
                    SqlStandIn.Meni("a-sm-cenartprod")()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Akcija(Ekran)
                    ' An article left in its field is validated again as the window closes, which
                    ' would ask the choice once more.
                    SqlStandIn.Kontrola(Ekran, "txtWArt").Text = ""
                    For Each f As Form In g.MdiChildren
                        f.Dispose()
                    Next
                End Using
            End Sub))
    End Sub

    <Fact>
    Public Sub GrupnaPromenaNaProdazniCeniSeZacuvuvaIOtvora()
        Dim Predlog As String() = Nothing, Istorija1 As String() = Nothing, Istorija2 As String() = Nothing
        ' Layout 69's articles at a 20% margin as regular prices for next year (2027 on 17.12.2026);
        ' 690001's price of 70 (2024 to the end of next year, stored here: a seeded list would take
        ' the id that CenArtProdTests' new list expects; the proposal takes the price valid today,
        ' and the program closes only a price that ends by the new one's end) is closed at the end
        ' of this year.
        Dim Godina As Integer = Date.Today.Year + 1
        Izvrsi("INSERT INTO SmCenArtProd (Sifra_Art, SmCenArtProd_Ime, CenaProd, Vazi_Od, Vazi_Do, TipRedAkc, SmCenArtProdAktiven, SmCenArtProdGrupenID, OpisCenArtProd, DatumNabC) " &
               "VALUES ('690001', '', 70, '2024-01-01', '" & Godina & "-12-31', 'R', 'D', 0, '', '2024-01-01')")
        SoGrupna(Sub(o)
                     Tab(o, "MojTabAnaliza")
                     Vnesi(o, "txtSifra_LayOutX", "69")
                     Klikni(o, "cmdPrik2X")
                     SqlStandIn.Kontrola(o, "txtSetMarzaX").Text = "20"
                     Klikni(o, "cmdSetMarzaX")
                     Predlog = Redovi(o, "lstCenGrOrgX", "art", "teknabc", "cena", "marza", "cenar")
                     CType(SqlStandIn.Kontrola(o, "optRedovenX"), RadioButton).Checked = True
                     CType(SqlStandIn.Kontrola(o, "txtXVaziOd"), DateTimePicker).Value = New Date(Godina, 1, 1)
                     CType(SqlStandIn.Kontrola(o, "txtXVaziDo"), DateTimePicker).Value = New Date(Godina, 12, 31)
                     Klikni(o, "cmdObrabotka")
                 End Sub)
        Sql.VoEkran(Of WTrgP.ObrSMCenArtProdGen)(Poraki, SqlStandIn.Meni("a-sm-cenartprod"),
            Sub(o)
                Tab(o, "MojTabPoed")
                Vnesi(o, "txtArt", "690001")
                Istorija1 = Redovi(o, "lstCenDob", "CenaProd", "vaziod", "vazido", "redakc")
                Vnesi(o, "txtArt", "690002")
                Istorija2 = Redovi(o, "lstCenDob", "CenaProd", "vaziod", "vazido", "redakc")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"690001|50|70|20.00|66", "690002|20|25|20.00|27"}, Predlog)
        Assert.Equal({"70.00|01/01/2024|12/31/" & (Godina - 1) & "|R", "66.00|01/01/" & Godina & "|12/31/" & Godina & "|R"}, Istorija1)
        Assert.Equal({"27.00|01/01/" & Godina & "|12/31/" & Godina & "|R"}, Istorija2)
        Assert.Contains("EXEC sp_SM_PodigniProd_Filter @Sifra_LayOut='69'", Sql.Log())
        Assert.Contains("EXEC SP_SM_Zatvori_Vaznost_Cen @SMCenArtProdID=", Sql.Log())
    End Sub

    <Fact>
    Public Sub GrupnaPromenaBezKriteriumDavaPoraka()
        Dim Lista As String() = Nothing
        ' Show with no article, layout or subgroup: the screen's own message, nothing loaded.
        SoGrupna(Sub(o)
                     Tab(o, "MojTabAnaliza")
                     Klikni(o, "cmdPrik2X")
                     Lista = Redovi(o, "lstCenGrOrgX", "art")
                 End Sub)
        Assert.Contains("Mora da se odbere kriterium", Assert.Single(Poraki))
        Assert.Empty(Lista)
    End Sub

    <Fact>
    Public Sub UsloviNaDobavuvacotNaArtiklotSeGledaatKajCenata()
        Dim Uslovi As String() = Nothing
        ' 690003, received from supplier 690001: that supplier's terms for its group 1.
        VoCeni(Of WTrgP.ObrSMCenArtProdGen)("btnNovRedoven",
            Sub(o)
                Vnesi(o, "txtWArt", "690003")
                Uslovi = Redovi(o, "lstCenDob_DDD", "vaziod", "vazido", "presm", "rabat1", "kaskadno", "rabat2", "rabat3", "redakc")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"01/01/2024|12/31/2050|1|5|D|2|1|R"}, Uslovi)
        Assert.Contains("EXEC SP_SM_DajAktUsl_Sta @Sifra_Art='690003'", Sql.Log())
    End Sub

    <Fact>
    Public Sub TabelarnaProdaznaCenaSoDm5SeZacuvuvaIOtvora()
        Dim Cena As String = "", Od As Date, Dob As Date
        ' With Konfig DM5 D (read at the login) a-sm-cenartprod opens the tabular screen: a new
        ' regular price of 690004 at 120 for next year (2027 on 17.12.2026: the screen refuses a new
        ' price that starts before today) is saved; reopening and choosing it shows it; changing it
        ' to 0 gives the screen's own message, unsaved.
        Dim Godina As Integer = Date.Today.Year + 1
        Izvrsi("UPDATE Konfig SET dm5 = 'D'")
        Try
            VoCeni(Of WTrgP.ObrSMCenArtProdTab)("btnNovRedoven",
                Sub(o)
                    Vnesi(o, "txtWArt", "690004")
                    CType(SqlStandIn.Kontrola(o, "txtWVaziOd"), DateTimePicker).Value = New Date(Godina, 1, 1)
                    CType(SqlStandIn.Kontrola(o, "txtWVaziDo"), DateTimePicker).Value = New Date(Godina, 12, 31)
                    Vnesi(o, "txtWNovaCenaProd", "120")
                    Klikni(o, "cmdObrabotka")
                End Sub)
            VoCeni(Of WTrgP.ObrSMCenArtProdTab)("btnOdberi",
                Sub(o)
                    Vnesi(o, "txtWArt", "690004")
                    Cena = SqlStandIn.Kontrola(o, "txtWNovaCenaProd").Text
                    Od = CType(SqlStandIn.Kontrola(o, "txtWVaziOd"), DateTimePicker).Value
                    Dob = CType(SqlStandIn.Kontrola(o, "txtWVaziDo"), DateTimePicker).Value
                    Vnesi(o, "txtWNovaCenaProd", "0")
                    Klikni(o, "cmdObrabotka")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET dm5 = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Art nema prod cena"}, Kazani)
        Assert.Equal("120.00", Cena)
        Assert.Equal(New Date(Godina, 1, 1), Od.Date)
        Assert.Equal(New Date(Godina, 12, 31), Dob.Date)
        Assert.Contains("EXEC sp_SM_ZacuvajSMCenArtProd @Sifra_Art='690004'", Sql.Log())
        Assert.DoesNotContain("EXEC sp_SM_IzmeniSMCenArtProd @Sifra_Art='690004'", Sql.Log())
    End Sub

    ''' <summary>Runs a query on the stand-in's database and gives its first value.</summary>
    Private Function Procitaj(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Runs Rabota on a-sm-cenartprod. Each price list choice window (frmSelektCena) is answered by
    ''' clicking the next button of Kopcinja (then btnOdberi); the program's questions (MsgKraj) are
    ''' answered yes; the prices per group of units (NorrelorSmCenGrOrg) get CenaG93 in group G93's
    ''' row and are taken; every other window is written down in Poraki and closed.
    ''' </summary>
    Private Sub VoCenovnik(ByVal Kopcinja As Queue(Of String), ByVal CenaG93 As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Using Odgovor As New Timer With {.Interval = 20}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.frmSelektCena)().Where(Function(f) f.Tag Is Nothing).ToList().ForEach(
                        Sub(f)
                            Dim Kopce As String = If(Kopcinja.Count > 0, Kopcinja.Dequeue(), "btnOdberi")
                            f.Tag = Kopce
                            f.BeginInvoke(New Action(Sub() CType(SqlStandIn.Kontrola(f, Kopce), Button).PerformClick()))
                        End Sub)
                    Application.DoEvents()
                    Odgovor.Start()
                    Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt("a-sm-cenartprod", "", "", "", Nothing, Nothing)
                    Rabota(Maska)
                    ' An article left in its field would be validated again as the window closes.
                    SqlStandIn.Kontrola(Maska, "txtWArt").Text = ""
                    Maska.Close()
                End Using
            End Sub,
            Sub(m)
                If m.IsMdiChild Then Return
                If TypeOf m Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(m, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf m Is WTrgP.NorrelorSmCenGrOrg Then
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstCenGrOrg"), WTrgP.NasLstEd)
                    Dim Red As Integer = Enumerable.Range(1, Lista.BrojNaRedici).First(Function(r) Lista.Pole("grorg", r).Trim() = "G93")
                    Lista.OdiNaRedicaKolona(Red, "cena")
                    SqlStandIn.Kontrola(m, "txtCena").Text = CenaG93
                    Lista.OdiNaRedicaKolona(If(Red > 1, Red - 1, Red + 1), "cena")
                    CType(SqlStandIn.Kontrola(m, "cmdPrikazi"), Button).PerformClick()
                Else
                    Poraki.Add(If(TypeOf m Is WTrgP.MsgOpst, SqlStandIn.Kontrola(m, "txtPoraka").Text, If(TypeOf m Is WTrgP.MsgKopce, SqlStandIn.Kontrola(m, "lblPoraka").Text, SqlStandIn.TekstNaPoraka(m))))
                    m.Close()
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' Types a row of the promotional prices' grid (its article, then its price) and moves to the
    ''' next row, so that the row's cells are taken.
    ''' </summary>
    Private Shared Sub VnesiAkcCena(ByVal Ekran As Form, ByVal Red As Integer, ByVal Art As String, ByVal Cena As String)
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, "lstPerCenCeni"), WTrgP.NasLstEd)
        Lista.OdiNaRedicaKolona(Red, "art")
        SqlStandIn.Kontrola(Ekran, "txtYSifArt").Text = Art
        Lista.OdiNaRedicaKolona(Red, "cena")
        SqlStandIn.Kontrola(Ekran, "txtYNovaCena").Text = Cena
        Lista.OdiNaRedicaKolona(Red + 1, "art")
    End Sub

    <Fact>
    Public Sub AkciskiCenovnikSoArtikliSeZacuvuvaIMenuva()
        ' A promotion "Vikend 93" (tab of the promotions) valid from tomorrow for ten days; bread
        ' 930001 at 25 in it (tab of the promotional prices), and a new promotional price of the
        ' bread in the same promotion is then refused; the bread's promotional price gets 24 for
        ' the group of units G93; the promotion's end moved ten days on moves its articles' prices;
        ' the bread replaced by flour 930002 at 40. With Konfig SmProd_Grupna the group change tab
        ' fills the promotion's name from its id.
        Dim Od As Date = Date.Today.AddDays(1), Dob As Date = Date.Today.AddDays(10)
        Dim Strana = Sub(m As Form, Koja As String)
                         Tab(m, Koja)
                         Application.DoEvents()
                     End Sub
        Dim Artikli As String() = Nothing, Odbien As Integer = -1
        VoCenovnik(New Queue(Of String)({"btnOdberi", "btnNovAkciski"}), "24",
            Sub(m)
                Strana(m, "MojTabOtvAkc")
                Klikni(m, "cmdNovAkcCen_OTV")
                SqlStandIn.Kontrola(m, "txtImeAkcCen_OTV").Text = "Vikend 93"
                CType(SqlStandIn.Kontrola(m, "txtVaziOd_OTV"), DateTimePicker).Value = Od
                CType(SqlStandIn.Kontrola(m, "txtVaziDo_OTV"), DateTimePicker).Value = Dob
                Klikni(m, "cmdObrabotka")
                Strana(m, "MojTabAkc")
                Klikni(m, "cmdYOdberiAkcCen")
                VnesiAkcCena(m, 1, "930001", "25")
                Klikni(m, "cmdObrabotka")
                Strana(m, "MojTabOsnoven")
                Vnesi(m, "txtWArt", "930001")
                Odbien = Poraki.Count
                Vnesi(m, "txtWArt", "930001")
                Klikni(m, "cmdPoOrgEd_W")
                Klikni(m, "cmdObrabotka")
                Strana(m, "MojTabOtvAkc")
                Klikni(m, "cmdEditAkcCen_OTV")
                CType(SqlStandIn.Kontrola(m, "txtVaziDo_OTV"), DateTimePicker).Value = Dob.AddDays(10)
                Klikni(m, "cmdObrabotka")
                Strana(m, "MojTabAkc")
                Klikni(m, "cmdYOdberiAkcCen")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstPerCenCeni"), WTrgP.NasLstEd)
                Artikli = Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) Lista.Pole("art", r) & "|" & Lista.Pole("cena", r)).Where(Function(r) r <> "|").ToArray()
                VnesiAkcCena(m, 1, "930002", "40")
                Klikni(m, "cmdObrabotka")
            End Sub)
        Dim Id As String = Procitaj("SELECT SmCenArtProdGrupenID FROM SMCenProdGrupen WHERE SmCenProdAkc_Ime = 'Vikend 93'")
        Assert.Equal(1, Odbien)
        Assert.Equal(1, Poraki.Count)
        Assert.Equal({"930001|25"}, Artikli)
        Assert.Contains("EXEC sp_SM_ZacuvajSMCenArtPr_Org @Sifra_Art='930001', @SMCenArtProdId=", Sql.Log())
        Assert.Contains("@Sif_GrOrg='G93', @CenaProdOrg=24", Sql.Log())
        Assert.Equal(Dob.AddDays(10).ToString("yyyy-MM-dd"), Procitaj("SELECT date(Vazi_Do) FROM SMCenProdGrupen WHERE SmCenArtProdGrupenID = " & Id))
        Assert.Equal("930002 40 " & Dob.AddDays(10).ToString("yyyy-MM-dd"),
                     Procitaj("SELECT group_concat(Sifra_Art || ' ' || CAST(CenaProd AS INT) || ' ' || date(Vazi_Do)) FROM SmCenArtProd WHERE SmCenArtProdGrupenID = " & Id))
        Assert.Equal("0", Procitaj("SELECT COUNT(*) FROM SmCenArtPr_Org WHERE Sifra_Art = '930001'"))
        Dim Ime As String = Nothing
        Izvrsi("UPDATE Konfig SET SmProd_Grupna = 'D'")
        Try
            VoCenovnik(New Queue(Of String)(), "",
                Sub(m)
                    Strana(m, "MojTabAnaliza")
                    Vnesi(m, "txtXIdAkcCen", Id)
                    Ime = SqlStandIn.Kontrola(m, "txtXImeAkcCen").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET SmProd_Grupna = NULL")
        End Try
        Assert.Equal("Vikend 93", Ime)
    End Sub

    <Fact>
    Public Sub IsprazmetaAkciskaCenaGoVaditArtiklotOdAkcijata()
        ' A promotion "Den 93" of today and tomorrow with package 930003 at 70; the promotion opened
        ' again, its price cleared and saved: the package's promotional price is deleted. (It starts
        ' today, so the promotions' choice offers it first; it is put off at the end.)
        Try
            VoCenovnik(New Queue(Of String)(), "",
                Sub(m)
                    Tab(m, "MojTabOtvAkc")
                    Application.DoEvents()
                    Klikni(m, "cmdNovAkcCen_OTV")
                    SqlStandIn.Kontrola(m, "txtImeAkcCen_OTV").Text = "Den 93"
                    CType(SqlStandIn.Kontrola(m, "txtVaziOd_OTV"), DateTimePicker).Value = Date.Today
                    CType(SqlStandIn.Kontrola(m, "txtVaziDo_OTV"), DateTimePicker).Value = Date.Today.AddDays(1)
                    Klikni(m, "cmdObrabotka")
                    Tab(m, "MojTabAkc")
                    Application.DoEvents()
                    Klikni(m, "cmdYOdberiAkcCen")
                    VnesiAkcCena(m, 1, "930003", "70")
                    Klikni(m, "cmdObrabotka")
                    Klikni(m, "cmdYOdberiAkcCen")
                    VnesiAkcCena(m, 1, "930003", "")
                    Klikni(m, "cmdObrabotka")
                End Sub)
            Assert.Empty(Poraki)
            Assert.Contains("EXEC sp_SM_ZacuvajSMCenArtProd @Sifra_Art='930003'", Sql.Log())
            Assert.Equal("0", Procitaj("SELECT COUNT(*) FROM SmCenArtProd s JOIN SMCenProdGrupen g ON g.SmCenArtProdGrupenID = s.SmCenArtProdGrupenID WHERE g.SmCenProdAkc_Ime = 'Den 93'"))
        Finally
            Izvrsi("UPDATE SMCenProdGrupen SET SmCenArtProdAktiven = 'N' WHERE SmCenProdAkc_Ime = 'Den 93'")
        End Try
    End Sub
End Class
