Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param15.sql's (unit 32, salesmen's group P32).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc15Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field (a date field takes it as its date) and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        ElseIf TypeOf Pole Is WTrgP.DatumTextBox Then
            CType(Pole, WTrgP.DatumTextBox).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    ''' <summary>Chooses the output (Ekran: the grid, else the viewer), presses Prikazi and reads the given columns joined by "|" (closed after reading).</summary>
    Private Shared Function Prikazi(ByVal p As Form, ByVal VoTabela As Boolean, ParamArray Koloni() As String) As String()
        Stikliraj(p, If(VoTabela, "btnEkran", "btnPreview"), True)
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Vrednost = Function(v As Object) If(TypeOf v Is Decimal OrElse TypeOf v Is Double, CDec(v).ToString("0.##"), Convert.ToString(v).Trim())
        Dim Rez As String()
        If VoTabela Then
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Rez = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Where(Function(r) Vrednost(r(Koloni(0))) <> "").Select(Function(r) String.Join("|", Koloni.Select(Function(k) Vrednost(r(k))))).ToArray()
        Else
            Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
            Rez = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                Where(Function(r) Vrednost(r.Cells(Koloni(0)).Value) <> "").
                Select(Function(r) String.Join("|", Koloni.Select(Function(k) Vrednost(r.Cells(k).Value)))).ToArray()
        End If
        Izv.Close()
        Return Rez
    End Function

    ''' <summary>Sets a Konfig column as a-konfigizm would (Nothing sets it back).</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pole & "] = @v", v)
                k.Parameters.AddWithValue("@v", If(CObj(Vrednost), DBNull.Value))
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' a-anal_naracki with Konfig AN_LimitPoDiv D, "Limit po div" ticked, unit 32 in March 2032 and
    ' salesmen's group P32: only salesman 32's order 3201, not salesman 33's 3202.
    <Fact>
    Public Sub NarackiSoLimitPoDivizijaZaGrupaPatnici()
        Dim Redovi As String() = Nothing
        Konfig("AN_LimitPoDiv", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgAnalNaracki)(Poraki, SqlStandIn.Meni("a-anal_naracki"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "32")
                    Vnesi(p, "txtOd", "2032-03-01")
                    Vnesi(p, "txtDo", "2032-03-31")
                    Stikliraj(p, "chLimitPoDiv", True)
                    Vnesi(p, "txtGPat", "P32")
                    Redovi = Prikazi(p, True, "Broj_Nar", "Sifra_Kup", "Iznos")
                End Sub)
        Finally
            Konfig("AN_LimitPoDiv", Nothing)
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"3201|003201|300"}, Redovi)
    End Sub

    ' a-pregl_kor for unit 32: joined on 1.1.2032 gives holder 00003201; then all join dates and born
    ' in February (the day and month bounds ticked) gives 00003202.
    <Fact>
    Public Sub KorisniciPoDatumZaclenuvanjeIRaganje()
        Dim Zacleneti As String() = Nothing, Rodeni As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKorisnici)(Poraki, SqlStandIn.Meni("a-pregl_kor"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "32"
                Stikliraj(p, "chSiteZ", False)
                Vnesi(p, "txtZacOd", "2032-01-01")
                Vnesi(p, "txtZacDo", "2032-01-01")
                Zacleneti = Prikazi(p, False, "Sifra_Kor")
                Stikliraj(p, "chSiteZ", True)
                Stikliraj(p, "chPosUsl", True)
                Vnesi(p, "txtMes", "2")
                Vnesi(p, "txtMesDo", "2")
                Rodeni = Prikazi(p, False, "Sifra_Kor")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"00003201"}, Zacleneti)
        Assert.Equal({"00003202"}, Rodeni)
    End Sub

    ' a-prodsovrat for unit 32 in March 2032: salesmen's group P32 (typed by its name) keeps 032001
    ' (10 sold, 2 back), the buyers from 003202 keep 032002 (5 for 100); grouped by buyer, one row a buyer.
    <Fact>
    Public Sub ProdadenoIVratenoPoGrupaPatniciKupuvaciIGrupiranje()
        Dim Grupa As String() = Nothing, Kupuvaci As String() = Nothing, PoKupuvac As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdSoVrat)(Poraki, SqlStandIn.Meni("a-prodsovrat"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "32") : Vnesi(p, "txtOd", "2032-03-01") : Vnesi(p, "txtDo", "2032-03-31")
                Stikliraj(p, "chPoArt", False)
                Vnesi(p, "txtGrPat", "Patnici 32")
                Grupa = Prikazi(p, True, "Sifra_Art", "Prodadeno", "Vrateno", "VrednProdadeno")
                Vnesi(p, "txtGrPat", "")
                Vnesi(p, "txtSifraOd", "003202")
                Kupuvaci = Prikazi(p, True, "Sifra_Art", "Prodadeno", "Vrateno", "VrednProdadeno")
                Vnesi(p, "txtSifraOd", "")
                Stikliraj(p, "optPoKomint", True)
                PoKupuvac = Prikazi(p, True, "Sifra_Art", "Prodadeno", "Vrateno", "VrednProdadeno")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"032001|10|2|100"}, Grupa)
        Assert.Equal({"032002|5|0|100"}, Kupuvaci)
        Assert.Equal({"003201|10|2|100", "003202|5|0|100"}, PoKupuvac)
    End Sub

    ' a-kusok_visok_popis with Konfig ostavi_ceni_popis_izv D, unit 32's count of 30.4.2032 without tax:
    ' 032001 at the count's 12 less its 20 % tax (10), at the last purchase price up to 31.12.2032 (8),
    ' at the average one (6.5); with tax at the count's own 12.
    <Fact>
    Public Sub KusokVisokPoIzbranaCena()
        Dim Katal As String() = Nothing, Posl As String() = Nothing, Pros As String() = Nothing, SoDanok As String() = Nothing
        Konfig("ostavi_ceni_popis_izv", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgPopis)(Poraki, SqlStandIn.Meni("a-kusok_visok_popis"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "32")
                    Vnesi(p, "txtOd", "2032-04-30")
                    Vnesi(p, "txtDo", "2032-12-31")
                    Stikliraj(p, "chSoDanok", False)
                    Katal = Prikazi(p, True, "Sifra_Art", "Cena")
                    Stikliraj(p, "optProsNab", True)
                    Posl = Prikazi(p, True, "Sifra_Art", "Cena")
                    Stikliraj(p, "optPoslNab", True)
                    Pros = Prikazi(p, True, "Sifra_Art", "Cena")
                    Stikliraj(p, "optKatal", True)
                    Stikliraj(p, "chSoDanok", True)
                    SoDanok = Prikazi(p, True, "Sifra_Art", "Cena")
                End Sub)
        Finally
            Konfig("ostavi_ceni_popis_izv", Nothing)
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"032001|10"}, Katal)
        Assert.Equal({"032001|8"}, Posl)
        Assert.Equal({"032001|6.5"}, Pros)
        Assert.Equal({"032001|12"}, SoDanok)
    End Sub

    ' a-prodart_komint for unit 32 in March 2032 (columns by the buyers' division 1: 003201's 32, 003202
    ' of none): division 1 number 32 keeps 003201's column; "Razbij" counts 003202's five 032002 as the
    ' ten 032001 they are made of.
    <Fact>
    Public Sub VkrsteniProdazbiPoPodelbaNaKupuvacIRazbienSostav()
        Dim Site As String() = Nothing, Klasa As String() = Nothing, Razbien As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-prodart_komint"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "32") : Vnesi(p, "txtOd", "2032-03-01") : Vnesi(p, "txtDo", "2032-03-31")
                CType(SqlStandIn.Kontrola(p, "lstPrikazi"), CheckedListBox).SetItemChecked(0, True)
                Site = Prikazi(p, False, "Tip", "SifraPodel", "Kolicina")
                Vnesi(p, "txtPod1", "32")
                Klasa = Prikazi(p, False, "Tip", "SifraPodel", "Kolicina")
                Vnesi(p, "txtPod1", "")
                Stikliraj(p, "chRazbij", True)
                Razbien = Prikazi(p, False, "Tip", "SifraPodel", "Kolicina")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"032001|32|8", "032002||5"}, Site)
        Assert.Equal({"032001|32|8"}, Klasa)
        Assert.Equal({"032001|32|8", "032001||10"}, Razbien)
    End Sub

    ' a-man_TopCustRep for unit 32 over all dates: location L32 keeps the buyers of 032002 (003202: 5 for
    ' 100, 003201: 1 for 20); salesman 32 as the buyer's own ("T") keeps 003202 too, whom salesman 33
    ' sold to. a-man_CallSheet of 003201: supplier 003202 keeps its 032002 (1 for 20).
    <Fact>
    Public Sub TopKupuvaciIPovikPoLokacijaKomercijalistIDobavuvac()
        Dim Lokacija As String() = Nothing, Komerc As String() = Nothing, Povik As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgManRep)(Poraki, SqlStandIn.Meni("a-man_TopCustRep"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "32"
                Stikliraj(p, "chSite", True)
                Vnesi(p, "txtLok", "L32")
                Lokacija = Prikazi(p, False, "Sifra_Kup", "Kolic", "Iznos")
                Vnesi(p, "txtLok", "")
                Vnesi(p, "txtPat", "32")
                Vnesi(p, "txtIstTek", "T")
                Komerc = Prikazi(p, False, "Sifra_Kup", "Kolic", "Iznos")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgManRep)(Poraki, SqlStandIn.Meni("a-man_CallSheet"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "32"
                Stikliraj(p, "chSite", True)
                Vnesi(p, "txtKup", "003201")
                Vnesi(p, "txtKom", "003202")
                Povik = Prikazi(p, False, "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"003202|5|100", "003201|1|20"}, Lokacija)
        Assert.Equal({"003201|9|100", "003202|5|100"}, Komerc)
        Assert.Equal({"032002|1|20"}, Povik)
    End Sub

    ' a-preglvozila received 1.1.-11.12.2032: brand 32 chosen in its list keeps the vehicle 032011,
    ' not 032012.
    <Fact>
    Public Sub PregledNaVozilaPoBrend()
        Dim Vozila As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPreglVozila)(Poraki, SqlStandIn.Meni("a-preglvozila"),
            Sub(p)
                Vnesi(p, "txtDatOd", "2032-01-01")
                Vnesi(p, "txtDatDo", "2032-12-11")
                Dim Brend As ComboBox = CType(SqlStandIn.Kontrola(p, "txtSifra_drg"), ComboBox)
                Brend.Focus()
                Application.DoEvents()
                Brend.SelectedIndex = Brend.Items.Cast(Of Object)().ToList().FindIndex(Function(z) z.ToString().Contains("Brend 32"))
                Brend.DroppedDown = False
                p.SelectNextControl(Brend, True, True, True, True)
                Vozila = Prikazi(p, False, "Sifra_Art")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"032011"}, Vozila)
    End Sub
End Class
