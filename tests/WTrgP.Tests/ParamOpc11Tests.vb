Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Preview and Prikazi. The rows are
''' seed/99zz-param11.sql's: unit 28's invoices of March 2032.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc11Tests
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

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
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

    ' a-analmatdok, a-AMD_vreme and a-AMD-brz for unit 28 in March 2032: 28/10/1 and 28/10/2; with the
    ' journal dates of March 2032 only 28/10/1 (its journal 28/1 of 2.3.2032; 28/2 is of April).
    <Theory>
    <InlineData("a-analmatdok", "sp_Anal_MatDok")>
    <InlineData("a-AMD_vreme", "sp_Anal_MatDok_SoVreme")>
    <InlineData("a-AMD-brz", "sp_AMD_BRZ")>
    Public Sub AnalitikaNaMatDokPoDatumNaNalog(ByVal Kod As String, ByVal Procedura As String)
        Dim Site, PoNalog As String()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrgEd", "28")
                Vnesi(p, "txtOd", "2032-03-01")
                Vnesi(p, "txtDo", "2032-03-31")
                Site = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
                Vnesi(p, "txtDatNalOd", "2032-03-01")
                Vnesi(p, "txtDatNalDo", "2032-03-31")
                PoNalog = VoPregled(p, Procedura, "Sifra_Dok", "Broj_Dok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 1", "10 2"}, Site)
        Assert.Equal({"10 1"}, PoNalog)
    End Sub

    ' a-det_preg_matdok, outgoing, tax rates of unit 28 in March 2032: 5 pieces at 5 %; received by the
    ' units of group GR28 only 28/10/2's 3; in the journals of March 2032 only 28/10/1's 2.
    <Fact>
    Public Sub DetalnaAnalizaPoTarifiPoPrimacIDatumNaNalog()
        Dim Site, Primac, PoNalog As String()
        Sql.VoEkran(Of WTrgP.PodgDetalenMatDok)(Poraki, SqlStandIn.Meni("a-det_preg_matdok"),
            Sub(p)
                Vnesi(p, "txtVlIz", "I")
                Vnesi(p, "txtOrgEd", "28")
                Vnesi(p, "txtOd", "2032-03-01")
                Vnesi(p, "txtDo", "2032-03-31")
                Site = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
                Vnesi(p, "txtPrGOrgEd", "GR28")
                Primac = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
                Vnesi(p, "txtPrGOrgEd", "")
                Vnesi(p, "txtDatNalOd", "2032-03-01")
                Vnesi(p, "txtDatNalDo", "2032-03-31")
                PoNalog = VoPregled(p, "sp_Anal_MatDok_PoTarifi", "POsn", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5 5"}, Site)
        Assert.Equal({"5 3"}, Primac)
        Assert.Equal({"5 2"}, PoNalog)
    End Sub

    ' a-toplistavred "Nabavki" for unit 28 in May 2032: article 002801 bought 10 times (6 from 002801, 4
    ' from 002802); with town G28 ticked only 002802's 4; salesman 28 the same 4 (receipt 28/20/2's),
    ' and with "Ist tek" T 002801's 6 (its present salesman is 28).
    <Fact>
    Public Sub TopListaNaNabavkiPoGradIPatnik()
        Dim Site, Grad, Patnik, Tekoven As String()
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistavred"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "28")
                Vnesi(p, "txtOd", "2032-05-01")
                Vnesi(p, "txtDo", "2032-05-31")
                Izberi(p, "chNabavki")
                Site = VoPregled(p, "sp_Art_TopLista_Nabavki", "Sifra_Art", "Kolic")
                Cekiraj(p, "lstGradovi", "G28")
                Grad = VoPregled(p, "sp_Art_TopLista_Nabavki", "Sifra_Art", "Kolic")
                Cekiraj(p, "lstGradovi", "G28", False)
                Vnesi(p, "txtPat", "28")
                Patnik = VoPregled(p, "sp_Art_TopLista_Nabavki", "Sifra_Art", "Kolic")
                Vnesi(p, "txtIstTek", "T")
                Tekoven = VoPregled(p, "sp_Art_TopLista_Nabavki", "Sifra_Art", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"002801 10"}, Site)
        Assert.Equal({"002801 4"}, Grad)
        Assert.Equal({"002801 4"}, Patnik)
        Assert.Equal({"002801 6"}, Tekoven)
    End Sub

    ' a-anal_devfakt for unit 28 in June 2032: invoice 28/10/3 of 30 EUR; "Po tarifi" splits it into 10 at
    ' 5 % (002801) and 20 at 18 % (002802).
    <Fact>
    Public Sub AnalitikaNaDevizniFakturiPoTarifi()
        Dim Site, PoTarifi As String()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-anal_devfakt"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "28")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                Vnesi(p, "txtOd", "2032-06-01")
                Vnesi(p, "txtDo", "2032-06-30")
                Site = VoPregled(p, "sp_Anal_DevFra", "Broj_Dok", "DevIznos")
                Izberi(p, "chPoTarifi")
                PoTarifi = VoPregled(p, "sp_Anal_DevFra", "Broj_Dok", "DevIznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"3 30"}, Site)
        Assert.Equal({"3 10", "3 20"}, PoTarifi)
    End Sub

    ' a-analvoz for unit 28 in July 2032: the van's invoice 28/10/4 and its transfer 28/10/5; with only
    ' "Pren. izlez" ticked the transfer.
    <Fact>
    Public Sub AnalitikaNaVozilaPrenosIzlez()
        Dim Site, Prenos As String()
        Sql.VoEkran(Of WTrgP.PodgAnalVozila)(Poraki, SqlStandIn.Meni("a-analvoz"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "28")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                Vnesi(p, "txtOd", "2032-07-01")
                Vnesi(p, "txtDo", "2032-07-31")
                Site = VoPregled(p, "sp_AnalDokVozila", "Sifra_Dok", "Broj_Dok")
                For Each Ime As String In {"optVlez", "optIzlez", "optPrenVlez"}
                    CType(SqlStandIn.Kontrola(p, Ime), CheckBox).Checked = False
                Next
                Izberi(p, "optPrenIzlez")
                Prenos = VoPregled(p, "sp_AnalDokVozila", "Sifra_Dok", "Broj_Dok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 4", "10 5"}, Site)
        Assert.Equal({"10 5"}, Prenos)
    End Sub

    ' a-gknal, journal 10: a posting on 1200 of unit 28 for client 002802 with number F-2801, checked with
    ' Ctrl+P: the number is in journal 28/1 for 002802 (Dobavuvac 2802), 002801's F-2801 is not named.
    <Fact>
    Public Sub NalogProverkaNaBrojNaDokumentZaKomintent()
        Sql.VoEkran(Of WTrgP.MaskGKNal)(Poraki, SqlStandIn.Meni("a-gknal"),
            Sub(e)
                Vnesi(e, "txtSifNal", "10")
                CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "kto")
                For Each v As String In {"1200", Nothing, "28", "2802", Nothing, "F-2801"}
                    Dim c As Control = e.ActiveControl
                    If v IsNot Nothing Then c.Text = v
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, New Object() {New KeyEventArgs(Keys.Enter)})
                    Application.DoEvents()
                Next
                GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(Keys.P Or Keys.Control)})
                Application.DoEvents()
                Pritisni(e, "cmdPonisti")
            End Sub)
        Dim Poraka As String = Poraki.Single(Function(p) p.Contains("Vakov broj dok."))
        Assert.Contains("Dobavuvac 2802", Poraka)
        Assert.DoesNotContain("Kupuvac 2801", Poraka)
    End Sub

End Class
