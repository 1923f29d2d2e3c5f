Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the stand-in's procedures accepted and dropped, chosen as a
''' user does: the option, then Ekran (the rows in a grid).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc4Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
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

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Chooses Preview, presses Prikazi and reads the viewer's rows as the given columns joined by blanks; closes it.</summary>
    Private Shared Function Preview(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnPreview")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Tekst(r.Cells(Koloni(0)).Value) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>
    ''' Chooses Ekran, presses Prikazi and reads the grid it opened as the given columns joined by blanks
    ''' (rows whose first column is empty, the grid's totals, left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnEkran")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-toplistaorg, unit 20 in October 2027: flour 10 to buyer 020001 (salesman 201 of group G20,
    ' carrier 000001) and 4 to buyer 020002 (salesman 202, carrier 000002), grouped by salesman, group of
    ' salesmen, buyer (its own layout, read in Preview) and carrier; salesman 202 keeps his sale.
    <Fact>
    Public Sub ProdazbaPoKomercijalistiGrupiKupuvaciIPrevoznici()
        Dim PoPat As String() = Nothing, PoGrPat As String() = Nothing, PoKup As String() = Nothing, PoPrev As String() = Nothing
        Dim Patnik202 As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistaorg"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "20")
                Vnesi(p, "txtOd", "2027-10-01")
                Vnesi(p, "txtDo", "2027-10-31")
                Izberi(p, "optPoPat")
                PoPat = Ekran(p, "Sifra_OE", "ImeOrg", "Kolic", "Vrednost")
                Izberi(p, "optPoGrPat")
                PoGrPat = Ekran(p, "Sifra_OE", "ImeOrg", "Kolic", "Vrednost")
                Izberi(p, "optPoKomint")
                PoKup = Preview(p, "Sifra_OE", "ImeOrg", "Kolic", "Vrednost")
                Izberi(p, "optPoPrevoz")
                PoPrev = Ekran(p, "Sifra_OE", "ImeOrg", "Kolic", "Vrednost")
                Vnesi(p, "txtPat", "202")
                Patnik202 = Ekran(p, "Sifra_OE", "ImeOrg", "Kolic", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"201 Patnik 201 10 500", "202 Patnik 202 4 200"}, PoPat)
        Assert.Equal({"G20 Grupa 20 10 500"}, PoGrPat.Where(Function(r) r.StartsWith("G")).ToArray())
        Assert.Equal({"020001 Kupuvac 20/1 10 500", "020002 Kupuvac 20/2 4 200"}, PoKup)
        Assert.Equal({"000001 Brz prevoz 10 500", "000002 Kombi prevoz 4 200"}, PoPrev)
        Assert.Equal({"000002 Kombi prevoz 4 200"}, Patnik202)
    End Sub
    ' a-prod_ponabC, unit 20 in November 2027: flour (purchase price 40) sold under it, 3 at 35 to 020001
    ' (salesman 201) and 2 at 30 to 020002 (salesman 202, buyers' division 20); the salesman 202 and
    ' the division 20 keep the second sale.
    <Fact>
    Public Sub ProdazbaPodNabavnaCenaPoKomercijalistIPodelba()
        Dim Site As String() = Nothing, Patnik As String() = Nothing, Podelba As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdPoNabC)(Poraki, SqlStandIn.Meni("a-prod_ponabC"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "20")
                Vnesi(p, "txtOd", "2027-11-01")
                Vnesi(p, "txtDo", "2027-11-30")
                Site = Ekran(p, "Broj_Dok", "Sifra_Kup", "Kolic", "Razlika")
                Vnesi(p, "txtPat", "202")
                Patnik = Ekran(p, "Broj_Dok", "Sifra_Kup", "Kolic", "Razlika")
                Vnesi(p, "txtPat", "")
                Vnesi(p, "txtPod1", "20")
                Podelba = Ekran(p, "Broj_Dok", "Sifra_Kup", "Kolic", "Razlika")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"3 020001 3 -15", "4 020002 2 -20"}, Site)
        Assert.Equal({"4 020002 2 -20"}, Patnik)
        Assert.Equal({"4 020002 2 -20"}, Podelba)
    End Sub
    ' a-anal_finodb, November 2027: the approval 20-311/20 to buyer 020001 was written by salesman 202,
    ' the buyer's salesman is 201: salesman 201 finds it only as the buyer's current one ("T").
    <Fact>
    Public Sub AnalitikaNaOdobrenijataPoTekovenKomercijalist()
        Dim Istoriski As String() = Nothing, Tekovni As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgFinOZ)(Poraki, SqlStandIn.Meni("a-anal_finodb"),
            Sub(p)
                Vnesi(p, "txtOd", "2027-11-01")
                Vnesi(p, "txtDo", "2027-11-30")
                Vnesi(p, "txtPat", "201")
                Istoriski = Preview(p, "Sifra_Kup", "Broj_Dok", "BrojDokF")
                Vnesi(p, "txtIstTek", "T")
                Tekovni = Preview(p, "Sifra_Kup", "Broj_Dok", "BrojDokF")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Istoriski)
        Assert.Equal({"020001 20 F-2020"}, Tekovni)
    End Sub
    ' a-anal-odobr-art, unit 20 in November 2027, a row a document: the approvals 20/49/1 to 020001
    ' (salesman 201) and 20/49/2 to 020002 (salesman 202, clients' division 20); the salesman 201 keeps
    ' the first, the division 20 the second.
    <Fact>
    Public Sub AnalitikaNaOdobrenijataPoArtikliPoKomercijalistIPodelba()
        Dim Site As String() = Nothing, Patnik As String() = Nothing, Podelba As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalOdobrArt)(Poraki, SqlStandIn.Meni("a-anal-odobr-art"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "20")
                Vnesi(p, "txtOd", "2027-11-01")
                Vnesi(p, "txtDo", "2027-11-30")
                Izberi(p, "optZb")
                Site = Ekran(p, "Broj_Dok", "Sifra_Kup", "OdobrNeto")
                Vnesi(p, "txtPat", "201")
                Patnik = Ekran(p, "Broj_Dok", "Sifra_Kup", "OdobrNeto")
                Vnesi(p, "txtPat", "")
                Vnesi(p, "txtPod1", "20")
                Podelba = Ekran(p, "Broj_Dok", "Sifra_Kup", "OdobrNeto")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 020001 10", "2 020002 5"}, Site)
        Assert.Equal({"1 020001 10"}, Patnik)
        Assert.Equal({"2 020002 5"}, Podelba)
    End Sub
    ' a-pregart with "Prikazi hierarhii" (the articles by categories) for 057001..057002: each article
    ' with its category and the two above it.
    <Fact>
    Public Sub ArtikliPoKategorii()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
            Sub(p)
                Vnesi(p, "txtArtOd", "057001")
                Vnesi(p, "txtArtDo", "057002")
                Izberi(p, "chPrikHier")
                Redovi = Preview(p, "Sifra_Art", "Ime_KHier", "Ime_KHier2", "Ime_KHier3")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"057001 Cokoladni 57 Slatki 57 Konditori 57", "057002 Bonboni 57 Slatki 57 Konditori 57"}, Redovi)
    End Sub
End Class
