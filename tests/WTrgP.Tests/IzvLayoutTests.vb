Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report screens whose "Ekran" output had no grid layout beside the exe: the option,
''' then Ekran, and the grid shows the layout's columns (one per column the procedure returns) with
''' the rows of existing seeds.
''' </summary>
<Collection("WTrgP")>
Public Class IzvLayoutTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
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
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Da As Boolean = True)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        If TypeOf Vrednost Is Date Then Return CDate(Vrednost).ToString("yyyy-MM-dd")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Ekran, presses Prikazi and reads the grid it opened: first its column captions in
    ''' order (the layout's Naslov), then each row as the given columns joined by blanks (the grid's
    ''' total rows, with an empty first column, left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Podg As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Podg, "btnEkran")
        CType(SqlStandIn.Kontrola(Podg, "cmdPrikazi"), Button).PerformClick()
        Return Mreza(Koloni)
    End Function

    ''' <summary>The last report window's grid: its columns, then its rows (see Ekran).</summary>
    Private Shared Function Mreza(ByVal Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim dg As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Stil As DataGridTableStyle = dg.TableStyles.Cast(Of DataGridTableStyle)().FirstOrDefault()
        Dim Naslovi As String = If(Stil Is Nothing, "", String.Join(" ", Stil.GridColumnStyles.Cast(Of DataGridColumnStyle)().
            Where(Function(k) Not k.MappingName.StartsWith("xxx")).Select(Function(k) k.MappingName)))
        Dim Redovi As String() = CType(dg.BindingContext(dg.DataSource, dg.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return {Naslovi}.Concat(Redovi).ToArray()
    End Function

    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", Pola(i + 1))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ' a-detpregl_akcii for unit 43 in July 2027 (seed 98g-akcii.sql): the promotion sales of package
    ' 004309 item by item (coffee 004301 and biscuits 004302 of invoices 1 and 2), in the grid of
    ' sp_AkciiPromo_DetalenPregled.xml.
    <Fact>
    Public Sub DetalenPregledNaAkciiNaEkran()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdPoAkcii)(Poraki, SqlStandIn.Meni("a-detpregl_akcii"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "43")
                Vnesi(p, "txtOd", "2027-07-01")
                Vnesi(p, "txtDo", "2027-07-31")
                Rez = Ekran(p, "Broj_Dok", "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Sifra_OE Sifra_Dok Broj_Dok Datum_Dok Sifra_Kup ImeKup Sifra_Pat Sifra_Art_Paket ImePaket Kolku_Akcii Sifra_Art imeart Kolic Cena Uces Iznos",
                      "1 004301 6 285", "1 004302 3 165.3", "2 004301 3 142.5", "2 004302 2 110.2"}, Rez)
    End Sub

    ' The packaging reports (seed 95-isporaki.sql): unit 95 gave buyer 000096 10 crates 009501 on
    ' 5.5.2027 (146/1), 4 came back on 9.5 (147/1). On the screen: a-kart_amboe the unit's card
    ' (sp_Kart_Ambalaza.xml), a-sost_amboe the unit's balance (sp_Pregl_Ambalaza_OE.xml), a-anal_amb
    ' the buyer's documents (sp_AnalStaAmbal.xml).
    <Fact>
    Public Sub AmbalazataNaEkran()
        Dim Kartica, Sostojba, Analitika As String()
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-kart_amboe"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95") : Vnesi(p, "txtAmb", "009501")
                Vnesi(p, "txtOd", "2027-05-06") : Vnesi(p, "txtDo", "2027-05-31")
                Kartica = Ekran(p, "Broj_Dok", "Sifra_Dok", "Sifra_Kup", "Zadolz", "Razdolz", "PrethZadolz")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-sost_amboe"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95") : Vnesi(p, "txtAmb", "009501") : Vnesi(p, "txtOd", "2027-05-31")
                Sostojba = Ekran(p, "Sifra_OE", "Sifra_Amb", "Izlez", "Vlez", "SostAmb")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-anal_amb"),
            Sub(p)
                Vnesi(p, "txtKom", "000096") : Vnesi(p, "txtOd", "2027-05-01") : Vnesi(p, "txtDo", "2027-05-31")
                Analitika = Ekran(p, "Broj_Dok", "Sifra_Dok", "Sifra_Amb", "Zadolz", "Razdolz")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Sifra_OE Sifra_Dok Broj_Dok Datum_Dok Sifra_Kup ImeKup Sifra_Amb ImeAmb Zadolz Razdolz PrethZadolz PrethRazdolz VoGamb",
                      "1 147 000096 0 4 10"}, Kartica)
        Assert.Equal({"Sifra_OE ImeOrg Sifra_Amb ImeAmb Vlez Izlez SostAmb", "95 009501 10 4 6"}, Sostojba)
        Assert.Equal({"Sifra_OE Sifra_Dok Broj_Dok Datum_Dok Sifra_Kup ImeKup Sifra_Amb ImeAmb Zadolz Razdolz",
                      "1 146 009501 10 0", "1 147 009501 0 4"}, Analitika)
    End Sub

    ' a-knfakt for unit 86 in November 2026 (seed 99a-izvfin.sql: F-8601 the issued invoice of 1230
    ' with 180 VAT, D-8601 the received one of 2460 with 360 VAT): the issued book with Konfig
    ' drzava unset (sp_Kniga_Fakt.xml), and with drzava SR the issued and received books
    ' (sp_Kniga_FaktIzlSR.xml, sp_Kniga_FaktVlSR.xml).
    <Fact>
    Public Sub KnigiNaFakturiNaEkran()
        Dim Knigi As New List(Of String())
        Dim Knigi86 = Sub(Izbori As String())
                          Sql.VoEkran(Of WTrgP.PodgKnigaFakt)(Poraki, SqlStandIn.Meni("a-knfakt"),
                              Sub(p)
                                  Izberi(p, "chSite", False)
                                  Vnesi(p, "txtOd", "2026-11-01") : Vnesi(p, "txtDo", "2026-11-30") : Vnesi(p, "txtOrgEd", "86")
                                  ' Journal dates in November too (the screen's default is 1 January of this year to today).
                                  Vnesi(p, "txtDatNalOd", "2026-11-01") : Vnesi(p, "txtDatNalDo", "2026-11-30")
                                  For Each i As String In Izbori
                                      Izberi(p, i)
                                      Knigi.Add(Ekran(p, "brojdok", "sifra_kup", "iznos", "danok1"))
                                  Next
                              End Sub)
                      End Sub
        Knigi86({"optIzlez"})
        Konfig("drzava", "SR")
        Try
            Knigi86({"optIzlez", "optVlez"})
        Finally
            Konfig("drzava", "")
        End Try
        Assert.Empty(Poraki)
        Dim Koloni As String = "sifra_oe sifra_dok imedok broj_dok brojdok datum_dok sifra_kup imekup kto iznos osnovica danok1 danok2 sifra_nal broj_nal"
        Assert.Equal({Koloni, "F-8601 008601 1230 180"}, Knigi(0).Where(Function(r) r = Koloni OrElse r.Contains("-86")).ToArray())
        Assert.Equal({Koloni, "F-8601 008601 1230 180"}, Knigi(1).Where(Function(r) r = Koloni OrElse r.Contains("-86")).ToArray())
        Assert.Equal({Koloni, "D-8601 008602 2460 360"}, Knigi(2).Where(Function(r) r = Koloni OrElse r.Contains("-86")).ToArray())
        Assert.Contains("EXEC sp_Kniga_FaktVlSR", Sql.Log())
    End Sub

    ' a-ceni_po_grorged of the shops (PL) for sugar 001002 (seed of UsloviTests): 61, 35.56 % over
    ' its purchase price of 45, in the grid of sp_Pregl_CenGrOrg.xml.
    <Fact>
    Public Sub CeniPoGrupaNaOrgEdNaEkran()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgCeniPoGOE)(Poraki, SqlStandIn.Meni("a-ceni_po_grorged"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "PL") : Vnesi(p, "txtArtOd", "001002") : Vnesi(p, "txtArtDo", "001002")
                Rez = Ekran(p, "Sif_GrOrg", "Sifra_Art", "Cena", "Nabavna", "Marza")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Sif_GrOrg Ime_GrOrg Sifra_Art imeart sifra_podg sifra_tar Cena Dozv Nabavna Marza", "PL 001002 61 45 35.56"}, Rez)
    End Sub
    ' a-prodsovrat for unit 87 in September 2027 (seed 99b-izvkomerc.sql): what each article sold
    ' (tea 10 for 400, coffee 15 for 900, juice 25 for 500: by name, the screen's first order) and what
    ' came back (nothing), in the grid of sp_Prodadeno_Vrateno.xml.
    <Fact>
    Public Sub ProdadenoIVratenoNaEkran()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdSoVrat)(Poraki, SqlStandIn.Meni("a-prodsovrat"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "87") : Vnesi(p, "txtOd", "2027-09-01") : Vnesi(p, "txtDo", "2027-09-30")
                Izberi(p, "chPoArt", False)
                Rez = Ekran(p, "Sifra_Art", "Prodadeno", "Vrateno", "VrednProdadeno")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Sifra_Art imeart Edmera Prodadeno Vrateno VrednProdadeno VrednVrateno ProcVrateno", "008702 10 0 400", "008701 15 0 900", "008703 25 0 500"}, Rez)
    End Sub
    ' a-mes_izv_real of salesman 87 in September 2027 at 2 denars a euro (seed 99b-izvkomerc.sql) with
    ' Konfig flxgakt D, which sends Ekran the grouping F and starts the layout without the grouping's
    ' suffix: by article coffee 15 for 900, tea 10 for 400, juice 10 for 200, in the grid of
    ' sp_MesecIzvReal.xml.
    <Fact>
    Public Sub MesecnaIzvestajRealizacijaNaEkran()
        Dim Rez As String() = Nothing
        Konfig("flxgakt", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgMesecIzvReal)(Poraki, SqlStandIn.Meni("a-mes_izv_real"),
                Sub(p)
                    Vnesi(p, "txtOd", "2027-09-01") : Vnesi(p, "txtDo", "2027-09-30")
                    Vnesi(p, "txtPat", "87") : Vnesi(p, "txtKurs", "2")
                    Rez = Ekran(p, "Sifra", "Kolic", "Iznos", "IznosEUR")
                End Sub)
        Finally
            Konfig("flxgakt", "")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Sifra Ime Kolic Iznos IznosEUR", "008701 15 900 450", "008702 10 400 200", "008703 10 200 100"}, Rez)
    End Sub

    ' a-etik_komint's on-screen list of the label data (cmdExcel) for clients 008701..008702 (seed
    ' 99b-izvkomerc.sql): 008701 with its object 1 (Market 87), 008702 without objects as object 0,
    ' both of salesman 87, in the grid of sp_PregledKomintObj.xml.
    <Fact>
    Public Sub EtiketiNaKomintentiNaEkran()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregKomint)(Poraki, SqlStandIn.Meni("a-etik_komint"),
            Sub(p)
                Vnesi(p, "txtKomintOd", "008701") : Vnesi(p, "txtKomintDo", "008702")
                CType(SqlStandIn.Kontrola(p, "cmdExcel"), Button).PerformClick()
                Rez = Mreza({"Sifra_Kup", "Sifra_Obj", "ImeObj", "Sifra_Pat"})
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Sifra_Kup ImeKup Sifra_Obj ImeObj Sifra_Pat Adresa SMesto", "008701 1 Market 87 87", "008702 0  87"}, Rez)
    End Sub
    ' a-promart with Konfig SerBrDali D and "So ser br" ticked, unit 97 in June 2029 (seed
    ' 99k-izvmater3.sql): the card 970001 sold on invoice 9706 under serial number 97001, in the grid
    ' of sp_ProdazbaNaKarticki.xml; with "Dupli ser br" that serial number entered twice, in the grid
    ' of sp_DuploVneseni_SeriskiBr.xml.
    <Fact>
    Public Sub ProdazbaNaKartickiNaEkran()
        Dim Prodazba As String() = Nothing, Dupli As String() = Nothing
        Konfig("serbrdali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promart"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtOd", "2029-06-01") : Vnesi(p, "txtDo", "2029-06-30")
                    Izberi(p, "chKarticki")
                    Prodazba = Ekran(p, "Broj_Dok", "SeriskiBr", "Kolic")
                    Izberi(p, "chDupliBr")
                    Dupli = Ekran(p, "Broj_Dok", "SeriskiBr", "Pati")
                End Sub)
        Finally
            Konfig("serbrdali", Nothing)
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Datum_Dok Sifra_OE Sifra_Dok Broj_Dok Sifra_Kup ImeKup SMesto Sifra_Art imeart SeriskiBr Kolic Cena Iznos", "9706 97001 1"}, Prodazba)
        Assert.Equal({"Sifra_Art imeart SeriskiBr Pati Datum_Dok Sifra_OE Sifra_Dok Broj_Dok Sifra_Kup ImeKup Kolic", "9706 97001 2"}, Dupli)
    End Sub
End Class
