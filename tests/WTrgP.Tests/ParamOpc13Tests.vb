Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Preview and Prikazi. The rows are
''' seed/99zz-param13.sql's: unit 30's articles and client 003001's invoices of July 2031.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc13Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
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
        Application.DoEvents()
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = True Else CType(Kopce, CheckBox).Checked = True
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>Chooses Preview, presses Prikazi and reads the page of the procedure's table (Nothing: the report's own): the given columns.</summary>
    Private Shared Function VoPregled(ByVal Ekran As Form, ByVal Procedura As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, "btnPreview")
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Viewer.ShowNthPage(If(Procedura Is Nothing, 1, Izv.dsTek.Tables.IndexOf(Procedura) + 1))
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>The review grid the screen opened, its rows as the given columns joined by "|" (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Tekst(r(k))))).Where(Function(r) Not r.StartsWith("|")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Sets a column of the firm's settings (Konfig), as the configuration of an installation holds it.</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pole & "] = @v", v)
            k.Parameters.AddWithValue("@v", Vrednost)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-kartkup for 003001 in July 2031: the turnover per account holds its three invoices (1115);
    ' with salesman 30 F-3001 and F-3003 (915); the foreign-currency card's only F-3003 (615).
    <Fact>
    Public Sub KarticaPrometPoKontaPoPatnikIVoDevizi()
        Dim Site, Patnik, Devizi As String()
        Sql.VoEkran(Of WTrgP.PodgKartIOS)(Poraki, SqlStandIn.Meni("a-kartkup"),
            Sub(p)
                Vnesi(p, "txtKomint", "003001")
                Vnesi(p, "txtOd", "2031-07-01")
                Vnesi(p, "txtDo", "2031-07-31")
                Site = VoPregled(p, "sp_Komint_PrometPoKta", "kto", "dolzi")
                Vnesi(p, "txtPat", "30")
                Patnik = VoPregled(p, "sp_Komint_PrometPoKta", "kto", "dolzi")
                Vnesi(p, "txtPat", "")
                Izberi(p, "btnDevKart")
                Devizi = VoPregled(p, "sp_Komint_PrometPoKta", "kto", "dolzi")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1200 1115"}, Site)
        Assert.Equal({"1200 915"}, Patnik)
        Assert.Equal({"1200 615"}, Devizi)
    End Sub

    ' a-finzatv for 003001 on the currency account 12030 in euros: by document date G-3004, G-3005; by
    ' due date G-3005 (due 10.8.2026) first; with salesman 30 only G-3004.
    <Fact>
    Public Sub ZatvoranjeVoDeviziPoDatumDospIPatnik()
        Dim PoDatum, PoDosp, Patnik As String()
        Sql.VoEkran(Of WTrgP.ObrZatvFin)(Poraki, SqlStandIn.Meni("a-finzatv"),
            Sub(e)
                Dim Stavki = Function() As String()
                                 CType(SqlStandIn.Kontrola(e, "cmdRaspr"), Button).PerformClick()
                                 Application.DoEvents()
                                 Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(e, "MojList"), WTrgP.NasLstEd)
                                 Return Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("brojdok", r).Trim()).Where(Function(b) b <> "").ToArray()
                             End Function
                Vnesi(e, "txtSifra_kup", "003001")
                Vnesi(e, "txtKto", "12030")
                Vnesi(e, "txtKojaVal", "978")
                PoDatum = Stavki()
                Izberi(e, "rDatumDosp")
                PoDosp = Stavki()
                Izberi(e, "rDatumDok")
                Vnesi(e, "txtSifra_Pat", "30")
                Patnik = Stavki()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"G-3004", "G-3005"}, PoDatum)
        Assert.Equal({"G-3005", "G-3004"}, PoDosp)
        Assert.Equal({"G-3004"}, Patnik)
    End Sub

    ' a-knfakt "Trosok" of unit 30 in September 2031 (documents and journals) on the screen (Konfig listtipnaltros 10): the
    ' receipt 30/20/2 and D-3006; where Konfig Dokr_Vo_KnigaDDV is N only D-3006.
    <Fact>
    Public Sub KnigaNaTrosociBezMaterijalniDokumenti()
        Dim Site As String() = Nothing, BezDokr As String() = Nothing
        Konfig("listtipnaltros", "10")
        Try
            For Each Dokr As String In {"", "N"}
                Konfig("Dokr_Vo_KnigaDDV", Dokr)
                Sql.VoEkran(Of WTrgP.PodgKnigaFakt)(Poraki, SqlStandIn.Meni("a-knfakt"),
                    Sub(p)
                        CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                        Vnesi(p, "txtOd", "2031-09-01")
                        Vnesi(p, "txtDo", "2031-09-30")
                        Vnesi(p, "txtDatNalOd", "2031-09-01")
                        Vnesi(p, "txtDatNalDo", "2031-09-30")
                        Vnesi(p, "txtOrgEd", "30")
                        Izberi(p, "optTros")
                        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                        Dim Redovi As String() = Izvestaj("brojdok", "osnovica")
                        If Dokr = "" Then Site = Redovi Else BezDokr = Redovi
                    End Sub)
            Next
        Finally
            Konfig("Dokr_Vo_KnigaDDV", "")
            Konfig("listtipnaltros", "")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"2|100", "D-3006|200"}, Site)
        Assert.Equal({"D-3006|200"}, BezDokr)
    End Sub

    ' a-upr_kart for unit 30 in November 2031: the differences handed to the new financial
    ' difference by code, 030001's 60 then 030002's 40; ordered by value 030002's first.
    <Fact>
    Public Sub FinansiskaRazlikaPodrerenaPoVrednost()
        Dim PoSifra As String() = Nothing, PoVrednost As String() = Nothing
        For Each Vrednost As Boolean In {False, True}
            Sql.VoEkran(Of WTrgP.ObrFinRazl)(Poraki, SqlStandIn.Meni("a-upr_kart"),
                Sub(o)
                    Vnesi(o, "txtOrgEd", "30")
                    Vnesi(o, "txtPocDat", "2031-11-01")
                    Vnesi(o, "txtKrDat", "2031-11-30")
                    CType(SqlStandIn.Kontrola(o, "chPodrVrednost"), CheckBox).Checked = Vrednost
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Dim m As WTrgP.MaskFinRazl = o.MdiParent.MdiChildren.OfType(Of WTrgP.MaskFinRazl)().Single()
                    Vnesi(m, "txtSifOE", "30")
                    Vnesi(m, "txtBrDok", SqlStandIn.Kontrola(m, "txtBrDok").Text)
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    Dim Stavki As String() = Enumerable.Range(1, Lista.Items.Count).Select(Function(r) Lista.Pole("sifart", r).Trim() & "|" & Tekst(CDec(Val(Lista.Pole("izlez", r).Replace(",", ""))))).
                        Where(Function(s) Not s.StartsWith("|")).ToArray()
                    m.Close()
                    If Vrednost Then PoVrednost = Stavki Else PoSifra = Stavki
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"030001|60", "030002|40"}, PoSifra)
        Assert.Equal({"030002|40", "030001|60"}, PoVrednost)
    End Sub

    ' a-cenovnik of unit 30 with brand 30: only 030001; the same by styles (Konfig DaliStil D,
    ' "Po stilovi" ticked).
    <Fact>
    Public Sub CenovnikPoBrandIPoStilovi()
        Dim Brand As String() = Nothing, Stilovi As String() = Nothing
        Konfig("DaliStil", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-cenovnik"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "30")
                    Vnesi(p, "txtBrandOd", "30")
                    Brand = VoPregled(p, Nothing, "Sifra_Art")
                    Izberi(p, "chPoStilovi")
                    Stilovi = VoPregled(p, Nothing, "Sifra_Art")
                End Sub)
        Finally
            Konfig("DaliStil", "")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"030001"}, Brand)
        Assert.Equal({"030001"}, Stilovi)
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe_stil @Sifra_OE=30", Sql.Log())
    End Sub

    ' a-pregart of 030001..030003 at location L30: the barcodes under the list are 030001's and
    ' 030003's, not those of 030002 (M30).
    <Fact>
    Public Sub KatalogBarKodoviPoLokacija()
        Dim BarKodovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
            Sub(p)
                Vnesi(p, "txtArtOd", "030001")
                Vnesi(p, "txtArtDo", "030003")
                Vnesi(p, "txtLok", "L30")
                BarKodovi = VoPregled(p, "sp_Katart_BarKod", "Sifra_Art", "Nom")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"030001 5300000300011", "030003 5300000300035"}, BarKodovi)
    End Sub

    ' a-pregart where Konfig DodCeni456 is "D" (price 4 only, one character): the screen opens and
    ' lists the same barcodes as above.
    <Fact>
    Public Sub KatalogSoSamoCena4()
        Dim BarKodovi As String() = Nothing
        Konfig("DodCeni456", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
                Sub(p)
                    Vnesi(p, "txtArtOd", "030001")
                    Vnesi(p, "txtArtDo", "030003")
                    Vnesi(p, "txtLok", "L30")
                    BarKodovi = VoPregled(p, "sp_Katart_BarKod", "Sifra_Art", "Nom")
                End Sub)
        Finally
            Konfig("DodCeni456", "")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"030001 5300000300011", "030003 5300000300035"}, BarKodovi)
    End Sub

    ' a-tekzal of unit 30 where Konfig PodgPocnuvaSo D offers "starts with": subgroup 300001 with its
    ' first 4 characters holds 030001 and 030002 (subgroups 3000..), not 030003 (303001).
    <Fact>
    Public Sub TekovnaZalihaPodgrupaPocnuvaSo()
        Dim Zaliha As String() = Nothing
        Konfig("PodgPocnuvaSo", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "30")
                    Vnesi(p, "txtPodg", "300001")
                    Izberi(p, "chPocnuvaSo")
                    Vnesi(p, "txtKolkuMesta", "4")
                    Zaliha = VoPregled(p, "sp_lanvenex_zaliha_oe", "Sifra_Art", "Zaliha")
                End Sub)
        Finally
            Konfig("PodgPocnuvaSo", "")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"030001 10", "030002 10"}, Zaliha)
    End Sub
End Class
