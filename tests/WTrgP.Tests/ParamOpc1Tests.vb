Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does: the option, then Preview and Prikazi. The rows are
''' seed/99zz-param1.sql's: unit 16's invoices of May 2030.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc1Tests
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

    ' a-kumul_prod for unit 16 ticked in the list, from 2026 to 31.5.2030 (the day: 16/10/3): every
    ' invoice; salesman 16 of the document (16/10/1 and 2), and with "Ist tek" T the buyer's present
    ' salesman (001602's is 16: all three); buyer type T16 (001601's invoices); town G17 (16/10/3);
    ' buyer 001601 with its object 2 (16/10/2).
    <Fact>
    Public Sub KumulativnaProdazbaPoOrgEdPatnikTipGradIObjekt()
        Dim Site, Patnik, Tekoven, Tip, Grad, Objekt As String()
        Dim Koloni As String() = {"Sifra", "DenKolic", "DenVrednost", "KumKolic", "KumVrednost"}
        Sql.VoEkran(Of WTrgP.PodgKumulProd)(Poraki, SqlStandIn.Meni("a-kumul_prod"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Site = Prikazi(p, Koloni)
                Vnesi(p, "txtPat", "16")
                Patnik = Prikazi(p, Koloni)
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, Koloni)
                Vnesi(p, "txtPat", "")
                Vnesi(p, "txtIstTek", "I")
                Vnesi(p, "txtTipKup", "T16")
                Tip = Prikazi(p, Koloni)
                Vnesi(p, "txtTipKup", "")
                Cekiraj(p, "lstGradovi", "G17")
                Grad = Prikazi(p, Koloni)
                Cekiraj(p, "lstGradovi", "G17", False)
                Vnesi(p, "txtSifraOd", "001601")
                CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox).SelectedIndex = 1
                Objekt = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 0 0 14 420", "001602 5 200 7 280"}, Site)
        Assert.Equal({"001601 0 0 14 420", "001602 0 0 2 80"}, Patnik)
        Assert.Equal({"001601 0 0 14 420", "001602 5 200 7 280"}, Tekoven)
        Assert.Equal({"001601 0 0 14 420", "001602 0 0 2 80"}, Tip)
        Assert.Equal({"001602 5 200 5 200"}, Grad)
        Assert.Equal({"001601 0 0 4 120", "001602 0 0 2 80"}, Objekt)
    End Sub

    ' The same where Konfig firmaxml is RALLAZA (a-konfigizm sets it), which runs the firm's own
    ' procedure: unit 16 ticked in the list and salesman 16 of the document (16/10/1 and 2).
    <Fact>
    Public Sub KumulativnaProdazbaSoOdmetnatiOdobrenijaPoOrgEdIPatnik()
        Dim Redovi As String() = Nothing
        Izvrsi("UPDATE Konfig SET firmaxml = 'RALLAZA'")
        Try
            Sql.VoEkran(Of WTrgP.PodgKumulProd)(Poraki, SqlStandIn.Meni("a-kumul_prod"),
                Sub(p)
                    Cekiraj(p, "lstOrgEd", "16")
                    Vnesi(p, "txtOd", "2026-01-01")
                    Vnesi(p, "txtDo", "2030-05-31")
                    Vnesi(p, "txtPat", "16")
                    Redovi = Prikazi(p, "Sifra", "DenKolic", "DenVrednost", "KumKolic", "KumVrednost")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET firmaxml = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"001601 0 0 14 420", "001602 0 0 2 80"}, Redovi)
        Assert.Contains("EXEC sp_Kumul_IzvZaProd_POdmetnat", Sql.Log())
    End Sub

    ' a-analfindok for unit 16 ticked in the list, from 2026 to May 2030: both invoices; buyer type T16
    ' (001601's); salesman 16 of the document (F-1601), and with "Ist tek" T the buyer's present
    ' salesman (001602's is 16: both).
    <Fact>
    Public Sub AnalitikaNaFinDokPoOrgEdTipIPatnik()
        Dim Site, Tip, Patnik, Tekoven As String()
        Dim Koloni As String() = {"sifra_kup", "broj_dok", "dolzi"}
        Sql.VoEkran(Of WTrgP.PodgAnalFinDok)(Poraki, SqlStandIn.Meni("a-analfindok"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Site = Prikazi(p, Koloni)
                Vnesi(p, "txtTipKup", "T16")
                Tip = Prikazi(p, Koloni)
                Vnesi(p, "txtTipKup", "")
                Vnesi(p, "txtPat", "16")
                Patnik = Prikazi(p, Koloni)
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 1601 300", "001602 1602 200"}, Site)
        Assert.Equal({"001601 1601 300"}, Tip)
        Assert.Equal({"001601 1601 300"}, Patnik)
        Assert.Equal({"001601 1601 300", "001602 1602 200"}, Tekoven)
    End Sub

    ' a-toplistavred for unit 16 ticked in the list, from 2026 to May 2030: buyer type T16 (001601's
    ' invoices 16/10/1 and 2); salesman 16 of the document (the same), and with "Ist tek" T the
    ' buyer's present salesman (all three).
    <Fact>
    Public Sub TopListaNaArtikliPoOrgEdTipIPatnik()
        Dim Tip, Patnik, Tekoven As String()
        Dim Koloni As String() = {"Sifra_Art", "Kolic", "Vrednost"}
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistavred"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Vnesi(p, "txtTipKup", "T16")
                Tip = Prikazi(p, Koloni)
                Vnesi(p, "txtTipKup", "")
                Vnesi(p, "txtPat", "16")
                Patnik = Prikazi(p, Koloni)
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 14 420", "001602 2 80"}, Tip)
        Assert.Equal({"001601 14 420", "001602 2 80"}, Patnik)
        Assert.Equal({"001601 14 420", "001602 7 280"}, Tekoven)
    End Sub

    ' a-toplistakup for unit 16 ticked in the list, from 2026 to May 2030: salesman 16 of the document
    ' (001601's two invoices), and with "Ist tek" T the buyer's present salesman (001602's too).
    <Fact>
    Public Sub TopListaNaKupuvaciPoOrgEdIPatnik()
        Dim Patnik, Tekoven As String()
        Dim Koloni As String() = {"Sifra_Kup", "BrIzlezi", "Kolic", "Vrednost"}
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistakup"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Vnesi(p, "txtPat", "16")
                Patnik = Prikazi(p, Koloni)
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 2 16 500"}, Patnik)
        Assert.Equal({"001601 2 16 500", "001602 1 5 200"}, Tekoven)
    End Sub

    ' a-prodnapl_komint for unit 16 ticked in the list, from 2026 to May 2030: salesman 16 of the
    ' document (F-1601), and with "Ist tek" T the buyer's present salesman (F-1602 too).
    <Fact>
    Public Sub ProdazbaINaplataPoOrgEdIPatnik()
        Dim Patnik, Tekoven As String()
        Sql.VoEkran(Of WTrgP.PodgProdNapl)(Poraki, SqlStandIn.Meni("a-prodnapl_komint"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Vnesi(p, "txtPat", "16")
                Patnik = Prikazi(p, "Sifra_Kup", "Fakturirano")
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Prikazi(p, "Sifra_Kup", "Fakturirano")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001601 300"}, Patnik)
        Assert.Equal({"001601 300", "001602 200"}, Tekoven)
    End Sub

    ' a-kartkup for 001601 from 2026 to May 2030: its invoice F-1601 and the invoices 16/10/1 and 2; with
    ' division 16 only F-1601.
    <Fact>
    Public Sub KarticaNaKupuvacPoDivizija()
        Dim Site, Divizija As String()
        Sql.VoEkran(Of WTrgP.PodgKartIOS)(Poraki, SqlStandIn.Meni("a-kartkup"),
            Sub(p)
                Vnesi(p, "txtKomint", "001601")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Site = Prikazi(p, "broj_dok", "dolzi")
                Vnesi(p, "txtDivizija", "16")
                Divizija = Prikazi(p, "broj_dok", "dolzi")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1601 300", "1 300", "2 200"}, Site)
        Assert.Equal({"1601 300"}, Divizija)
    End Sub

    ' a-analmatdok for unit 16 in May 2030: by date the receipt 16/20/1 from 001602 (town G17) comes
    ' first; "Po grad" puts 001601's invoices (town G16) before it.
    <Fact>
    Public Sub AnalitikaNaMatDokPoGrad()
        Dim PoDatum, PoGrad As String()
        Dim Koloni As String() = {"Sifra_Dok", "Broj_Dok", "Sifra_Kup"}
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                Vnesi(p, "txtOrgEd", "16")
                Vnesi(p, "txtOd", "2030-05-01")
                Vnesi(p, "txtDo", "2030-05-31")
                PoDatum = Prikazi(p, Koloni)
                Izberi(p, "optPoGrad")
                PoGrad = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"20 1 001602", "10 1 001601", "10 2 001601", "10 3 001602"}, PoDatum)
        Assert.Equal({"10 1 001601", "10 2 001601", "20 1 001602", "10 3 001602"}, PoGrad)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-brand_pomes by article for unit 16 ticked in the list, from 2026 to May 2030, in the order of the
    ' names (the list of orders scrolled to its second row): 'Alfa 16' before 'Zeta 16'; May's column
    ' and the quantity in pieces ("Prik kolic"), in kg ("Prik tez") and in brand units (the default).
    <Fact>
    Public Sub ProdazbaPoArtikliPoMeseciVoKolicinaPoIme()
        Dim Parcinja, Kg, Brend As String()
        Dim Koloni As String() = {"Sifra", "Ime", "M05", "Kolic", "Vrednost"}
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-brand_pomes"),
            Sub(p)
                Cekiraj(p, "lstOrgEd", "16")
                Vnesi(p, "txtOd", "2026-01-01")
                Vnesi(p, "txtDo", "2030-05-31")
                Izberi(p, "optArt")
                CType(SqlStandIn.Kontrola(p, "lstPodr"), ListBox).TopIndex = 1
                Izberi(p, "optKolic")
                Parcinja = Prikazi(p, Koloni)
                Izberi(p, "optTez")
                Kg = Prikazi(p, Koloni)
                Izberi(p, "optULT")
                Brend = Prikazi(p, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001602 Alfa 16 7 7 280", "001601 Zeta 16 14 14 420"}, Parcinja)
        Assert.Equal({"001602 Alfa 16 10.5 10.5 280", "001601 Zeta 16 7 7 420"}, Kg)
        Assert.Equal({"001602 Alfa 16 21 21 280", "001601 Zeta 16 28 28 420"}, Brend)
    End Sub

End Class
