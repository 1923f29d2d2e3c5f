Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Preview and Prikazi. The rows are
''' seed/99zz-param5.sql's: unit 21's invoices of March 2031.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc5Tests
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

    ''' <summary>Ticks (or clears) the item of code Kod in a checked list.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String, Optional ByVal Vklucen As Boolean = True)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, Vklucen)
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the viewer it opened: the given columns of each row
    ''' joined by blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, "btnPreview")
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Tekst(r.Cells(Koloni(0)).Value) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>Chooses Preview, presses Prikazi and reads the page of the procedure's table: the given columns.</summary>
    Private Shared Function VoPregled(ByVal Ekran As Form, ByVal Procedura As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, "btnPreview")
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Viewer.ShowNthPage(Izv.dsTek.Tables.IndexOf(Procedura) + 1)
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-analmatdok by article (Po art) for unit 21 in March 2031: both kinds give 002101 (5) and 002102
    ' (2); services only (Art cleared) 002102; "Bez komint" and "Bez patnik" only 21/10/2's 4 of 002101;
    ' level 97 21/10/2, its "kontra" 21/10/1; operator 21 and "Datum vnes" (21/10/2 keyed in April) 21/10/1.
    <Fact>
    Public Sub AnalitikaNaMatDokPoArtikliUslugiBezKomintentNivoIOperator()
        Dim Site, Uslugi, BezKomint, BezPatnik, Nivo, Kontra, Oper, DatVnes As String()
        Dim Koloni As String() = {"Sifra_Art", "Kolic"}
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                Vnesi(p, "txtOrgEd", "21")
                Vnesi(p, "txtOd", "2031-03-01")
                Vnesi(p, "txtDo", "2031-03-31")
                Izberi(p, "chArtikli")
                Site = Prikazi(p, Koloni)
                CType(SqlStandIn.Kontrola(p, "chArt"), CheckBox).Checked = False
                Uslugi = Prikazi(p, Koloni)
                Izberi(p, "chArt")
                Izberi(p, "chNemaKomint")
                BezKomint = Prikazi(p, Koloni)
                CType(SqlStandIn.Kontrola(p, "chNemaKomint"), CheckBox).Checked = False
                Izberi(p, "chNemaPatnik")
                BezPatnik = Prikazi(p, Koloni)
                CType(SqlStandIn.Kontrola(p, "chNemaPatnik"), CheckBox).Checked = False
                Vnesi(p, "txtNivo", "97")
                Nivo = Prikazi(p, Koloni)
                Izberi(p, "chKFNivo")
                Kontra = Prikazi(p, Koloni)
                Vnesi(p, "txtNivo", "")
                Vnesi(p, "txtOperator", "21")
                Oper = Prikazi(p, Koloni)
                Vnesi(p, "txtOperator", "")
                Izberi(p, "chDatVnes")
                DatVnes = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"002101 5", "002102 2"}, Site)
        Assert.Equal({"002102 2"}, Uslugi)
        Assert.Equal({"002101 4"}, BezKomint)
        Assert.Equal({"002101 4"}, BezPatnik)
        Assert.Equal({"002101 4"}, Nivo)
        Assert.Equal({"002101 1", "002102 2"}, Kontra)
        Assert.Equal({"002101 1", "002102 2"}, Oper)
        Assert.Equal({"002101 1", "002102 2"}, DatVnes)
    End Sub

    ' a-det_preg_matdok, outgoing, tax rates of unit 21 in March 2031: 7 pieces at 5 %; "Datum vnes" 21/10/1's 3
    ' (21/10/2 was keyed in April).
    <Fact>
    Public Sub DetalnaAnalizaPoTarifiPoDatumVnes()
        Dim Site, DatVnes As String()
        Sql.VoEkran(Of WTrgP.PodgDetalenMatDok)(Poraki, SqlStandIn.Meni("a-det_preg_matdok"),
            Sub(p)
                Vnesi(p, "txtVlIz", "I")
                Vnesi(p, "txtOrgEd", "21")
                Vnesi(p, "txtOd", "2031-03-01")
                Vnesi(p, "txtDo", "2031-03-31")
                Site = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
                Izberi(p, "chDatVnes")
                DatVnes = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5 7"}, Site)
        Assert.Equal({"5 3"}, DatVnes)
    End Sub

    ' a-promtar, outgoing, unit 21 in March 2031, journal type 10: its tax rates hold 21/10/2's 4 pieces;
    ' with "kontra" the others' 3 (21/10/1); grouped by unit, the rows carry unit 21.
    <Fact>
    Public Sub PrometPoTarifiBezTipNaNalogIPoOrgEd()
        Dim Nalog, Kontra, PoOE As String()
        Sql.VoEkran(Of WTrgP.PodgPromTar)(Poraki, SqlStandIn.Meni("a-promtar"),
            Sub(p)
                Vnesi(p, "txtKniga", "I")
                Vnesi(p, "txtOrgEd", "21")
                Vnesi(p, "txtOd", "2031-03-01")
                Vnesi(p, "txtDo", "2031-03-31")
                Vnesi(p, "txtSifNal", "10")
                Nalog = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
                Izberi(p, "chKTipNal")
                Kontra = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
                Vnesi(p, "txtSifNal", "")
                Izberi(p, "chGrpPoOrgEd")
                PoOE = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "Sifra_OE", "POsn", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5 4"}, Nalog)
        Assert.Equal({"5 3"}, Kontra)
        Assert.Equal({"21 5 7"}, PoOE)
    End Sub

    ' a-AMD_vreme and a-AMD-brz, each for unit 21 in March 2031: 21/10/1 and 21/10/2; level 97 21/10/2;
    ' operator 21 and "Datum vnes" (21/10/2 keyed in April) 21/10/1.
    <Theory>
    <InlineData("a-AMD_vreme", "sp_Anal_MatDok_SoVreme")>
    <InlineData("a-AMD-brz", "sp_AMD_BRZ")>
    Public Sub AnalitikaSoVremeIBrzaPoNivoOperatorIDatumVnes(ByVal Kod As String, ByVal Procedura As String)
        Dim Site, Nivo, Oper, DatVnes As String()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrgEd", "21")
                Vnesi(p, "txtOd", "2031-03-01")
                Vnesi(p, "txtDo", "2031-03-31")
                Site = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
                Vnesi(p, "txtNivo", "97")
                Nivo = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
                Vnesi(p, "txtNivo", "")
                Vnesi(p, "txtOperator", "21")
                Oper = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
                Vnesi(p, "txtOperator", "")
                Izberi(p, "chDatVnes")
                DatVnes = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 1", "10 2"}, Site)
        Assert.Equal({"10 2"}, Nivo)
        Assert.Equal({"10 1"}, Oper)
        Assert.Equal({"10 1"}, DatVnes)
    End Sub

    ' a-anal_komp for unit 21 (due dates to the end of 2031): 001601 owes 530 as buyer (F-2101, F-2102 and
    ' invoice 21/10/1's 30) and is owed 1000; the buyer's documents of 10.3 to 31.3.2031 only 230.
    <Fact>
    Public Sub AnalizaZaKompenzacijaPoDatumNaDokKupuvac()
        Dim Site, PoDatum As String()
        Dim Koloni As String() = {"sifra_kup", "saldo_kup", "saldo_dob", "za_kompenzacija"}
        Sql.VoEkran(Of WTrgP.PodgZaKompenz)(Poraki, SqlStandIn.Meni("a-anal_komp"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "21")
                Vnesi(p, "txtDatDokOd", "2031-12-31")
                Vnesi(p, "txtDatDokDo", "2031-12-31")
                Site = VoPregled(p, "sp_AnalZaKompez", Koloni)
                Vnesi(p, "txtDatDokKupOd", "2031-03-10")
                Vnesi(p, "txtDatDokKupDo", "2031-03-31")
                CType(SqlStandIn.Kontrola(p, "chDatDokKup"), CheckBox).Checked = False
                PoDatum = VoPregled(p, "sp_AnalZaKompez", Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 530 1000 530"}, Site)
        Assert.Equal({"001601 230 1000 230"}, PoDatum)
    End Sub

End Class
