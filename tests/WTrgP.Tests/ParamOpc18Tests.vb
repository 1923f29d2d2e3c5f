Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param18.sql's (unit 35, unit group GR35).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc18Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Sets a date field as a user does: it takes the focus, gets the date, and is left.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>Chooses Ekran, presses Prikazi and reads the grid: the given columns of each row joined by blanks; closes it.</summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnEkran")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rez As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the viewer: the given columns of each row joined by
    ''' blanks, after the report's parameters (its labels) joined by "|"; closes it.
    ''' </summary>
    Private Shared Function Preview(ByVal Forma As Form, ByRef Parametri As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnPreview")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Parametri = String.Join("|", Pregled.Controls.OfType(Of Label)().Select(Function(l) l.Text))
        Dim Rez As String() = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    ' a-kartart of 035001 in unit 35 over all dates: "Neprik pren" leaves out the transfer 35/35/1;
    ' client 003501's object 2 keeps invoice 35/10/2; the journal dates of April 2032 keep what journal
    ' 35/2 booked, and open the card with what journal 35/1 booked (10 in, 2 out); "Planski ceni"
    ' values each item at GR35's planned price, 118 less 18 % tax; "Po nabceni" from May 2032 without
    ' transfers opens with 5 out, not 6; the unit group PL (unit 1) has none of it, GR35 all.
    <Fact>
    Public Sub KarticaArtiklPoPrenosniciObjektNalogPlanskiCeniIGrupa()
        Dim Par As String = "", NalPar As String = "", NabPar As String = ""
        Dim Site, BezPren, Objekt, Nalog, Planski, GrupaPL, GrupaGR35 As String()
        Dim Koloni As String() = {"Sifra_Dok", "Broj_Dok", "Vlez", "Izlez", "Cena"}
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "35")
                Vnesi(p, "txtArt", "035001")
                Izberi(p, "chSite")
                Izberi(p, "chRazCeni", False)
                Site = Preview(p, Par, Koloni)
                Izberi(p, "chNePrikPren")
                BezPren = Preview(p, Par, Koloni)
                Izberi(p, "chNePrikPren", False)
                Vnesi(p, "txtKomint", "003501")
                CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox).SelectedIndex = 1
                Objekt = Preview(p, Par, Koloni)
                Vnesi(p, "txtKomint", "")
                Datum(p, "txtDatNalOd", New Date(2032, 4, 1))
                Datum(p, "txtDatNalDo", New Date(2032, 4, 30))
                Nalog = Preview(p, NalPar, Koloni)
                Izberi(p, "chSite1")
                Izberi(p, "optMagCeni")
                Planski = Preview(p, Par, Koloni)
                Izberi(p, "optNabCeni")
                Izberi(p, "chNePrikPren")
                Izberi(p, "chSite", False)
                Datum(p, "txtOd", New Date(2032, 5, 1))
                Datum(p, "txtDo", New Date(2032, 5, 31))
                Preview(p, NabPar, Koloni)
                Izberi(p, "chNePrikPren", False)
                Izberi(p, "chSite")
                Izberi(p, "optStandard")
                Izberi(p, "chRazCeni", False)
                Vnesi(p, "txtOrgEd", "")
                Vnesi(p, "txtGOrgEd", "PL")
                GrupaPL = Preview(p, Par, Koloni)
                Vnesi(p, "txtGOrgEd", "GR35")
                GrupaGR35 = Preview(p, Par, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"20 1 10 0 50", "10 1 0 2 80", "10 2 0 3 80", "35 1 0 1 50"}, Site)
        Assert.Equal({"20 1 10 0 50", "10 1 0 2 80", "10 2 0 3 80"}, BezPren)
        Assert.Equal({"10 2 0 3 80"}, Objekt)
        Assert.Equal({"10 2 0 3 80", "35 1 0 1 50"}, Nalog)
        Assert.Contains("Izlez = 2.0000", NalPar)
        Assert.Equal({"20 1 10 0 100", "10 1 0 2 100", "10 2 0 3 100", "35 1 0 1 100"}, Planski)
        Assert.Contains("Izlez = 5.0000", NabPar)
        Assert.Empty(GrupaPL)
        Assert.Equal(Site, GrupaGR35)
    End Sub

    ' a-kartart: client 003501 typed, cleared and typed again offers its objects again (the object
    ' list stayed empty).
    <Fact>
    Public Sub KarticaArtiklObjektiPoPovtorenKlient()
        Dim Pred As Integer, Posle As Integer
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Dim Obj = CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox)
                Vnesi(p, "txtKomint", "003501")
                Pred = Obj.Items.Count
                Vnesi(p, "txtKomint", "")
                Vnesi(p, "txtKomint", "003501")
                Posle = Obj.Items.Count
            End Sub)
        Assert.Empty(Poraki)
        Assert.True(Pred > 1)
        Assert.Equal(Pred, Posle)
    End Sub

    ' a-kartart: a letter typed in the object box before any client is chosen (its list is empty)
    ' stays there; selecting the first of no objects threw.
    <Fact>
    Public Sub KarticaArtiklBukvaVoPraznaListaObjekti()
        Dim Otipkano As String = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Dim Obj = CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox)
                Obj.Focus()
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Obj, New Object() {New KeyPressEventArgs("a"c)})
                Otipkano = Obj.Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("a", Otipkano)
    End Sub

    ' a-kartart of 035001 in unit 35 where the site keeps control numbers (Konfig rokkontr K): "So
    ' kontrser" with number 35A keeps the receipt 35/20/1 of that number.
    <Fact>
    Public Sub KarticaArtiklPoKontrolenBroj()
        Dim Redovi As String() = Nothing, Par As String = ""
        Izvrsi("UPDATE Konfig SET rokkontr = 'K'")
        Try
            Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "35")
                    Vnesi(p, "txtArt", "035001")
                    Izberi(p, "chSite")
                    Izberi(p, "chRazCeni", False)
                    Izberi(p, "chPrikKontrSer")
                    Vnesi(p, "txtKontrSer", "35A")
                    Redovi = Preview(p, Par, "Sifra_Dok", "Broj_Dok", "KontrSer")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET rokkontr = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"20 1 KK>35A"}, Redovi)
    End Sub

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as ParamOpc1Tests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-stt_pokomerc for unit 35 in March and April 2032: salesman 35's sales, per brand: 5 of 035001
    ' (no brand, 400) and 4 of 035002 (brand 35, 120); client class 1 number 35 (client 003501) keeps
    ' 035001's; hierarchy H35 keeps 035002's; "Prik tezini" counts kg: 10 and 2.
    <Fact>
    Public Sub ProdazbaPoKomercijalistiPoKlasaHierarhijaITezina()
        Dim Par As String = ""
        Dim Site, Klasa, Hier, Tezina As String()
        Dim Koloni As String() = {"Sifra_Pat", "Sifra_Brand", "Kolic", "Vrednost"}
        Sql.VoEkran(Of WTrgP.PodgSTTKomercReg)(Poraki, SqlStandIn.Meni("a-stt_pokomerc"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "35")
                Datum(p, "txtOd", New Date(2032, 3, 1))
                Datum(p, "txtDo", New Date(2032, 4, 30))
                Vnesi(p, "txtPat", "35")
                Site = Preview(p, Par, Koloni)
                Vnesi(p, "txtPod1", "35")
                Klasa = Preview(p, Par, Koloni)
                Vnesi(p, "txtPod1", "")
                Dim Hierarhii = CType(SqlStandIn.Kontrola(p, "lstSifHier"), ComboBox)
                Hierarhii.Focus()
                Application.DoEvents()
                Hierarhii.DroppedDown = False
                Hierarhii.SelectedIndex = Enumerable.Range(0, Hierarhii.Items.Count).First(Function(i) Hierarhii.GetItemText(Hierarhii.Items(i)).Contains("H35"))
                Hier = Preview(p, Par, Koloni)
                Hierarhii.SelectedIndex = -1
                Izberi(p, "chPrikTezini")
                Tezina = Preview(p, Par, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"35  5 400", "35 35 4 120"}, Site)
        Assert.Equal({"35  5 400"}, Klasa)
        Assert.Equal({"35 35 4 120"}, Hier)
        Assert.Equal({"35  10 400", "35 35 2 120"}, Tezina)
    End Sub

    ' a-mmo-1 for unit 35 with "Prik promet" for April 2032: 035001's stock 4 and what went out in
    ' April, 4 (invoice 35/10/2 and transfer 35/35/1).
    <Fact>
    Public Sub TrebovanjeSoPrometVoPeriod()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZalMMO)(Poraki, SqlStandIn.Meni("a-mmo-1"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "35")
                Izberi(p, "chPrikaziPromet")
                Datum(p, "txtOd", New Date(2032, 4, 1))
                Datum(p, "txtDo", New Date(2032, 4, 30))
                Redovi = Ekran(p, "Sifra_Art", "Zaliha", "Promet")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"035001 4 4"}, Redovi)
    End Sub

    ' a-pec_treb_GR for plant GRADSK's plan 980 (type 1) at the last purchase price for unit 1: 120 of
    ' flour 001001 at 38.5 and 4 of sugar 001002 at 45; "so danok" adds their 5 % tax.
    <Fact>
    Public Sub TrebovanjePoPlanSoDanok()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRandGR)(Poraki, SqlStandIn.Meni("a-pec_treb_GR"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "GRADSK")
                Vnesi(p, "txtTipNar", "1")
                Vnesi(p, "txtBrPlan", "980")
                Izberi(p, "optPoslNab")
                Vnesi(p, "txtSifOE", "1")
                Izberi(p, "chSoDanok", False)
                Bez = Ekran(p, "Sifra_Art", "Kolic", "Iznos")
                Izberi(p, "chSoDanok")
                So = Ekran(p, "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001 120 4620", "001002 4 180"}, Bez)
        Assert.Equal({"001001 120 4851", "001002 4 189"}, So)
    End Sub
End Class
