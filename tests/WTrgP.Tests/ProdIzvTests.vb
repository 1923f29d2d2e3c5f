Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The sales reports and price screens from their menu entries against the SQL
''' Server stand-in: unit 47's documents of March 2024 (seed/98j-prodizv.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ProdIzvTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ' Logs in, opens the menu code and hands its screen of type T to Akcija; other windows that come
    ' up are written down in Poraki and closed (the program's questions answered "Vo red").
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(Objekt(f, "KopceDA"), Button)
                            Poraki.Add(If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f), String.Join(" ", Natpisi(f))))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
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

    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    Private Shared Function Objekt(ByVal Od As Object, ByVal ParamArray Pat() As String) As Object
        For Each Ime As String In Pat
            Dim Tip As Type = Od.GetType()
            Dim Najdeno As Object = Nothing
            Do While Najdeno Is Nothing AndAlso Tip IsNot Nothing
                Dim p = Tip.GetProperty(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Dim f = Tip.GetField(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                Najdeno = If(p IsNot Nothing, p.GetValue(Od, Nothing), If(f IsNot Nothing, f.GetValue(Od), Nothing))
                Tip = Tip.BaseType
            Loop
            Od = Najdeno
        Next
        Return Od
    End Function

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Taster As Keys)
        If Taster = Keys.Tab Then
            Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Else
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Taster)})
        End If
        Application.DoEvents()
    End Sub

    Private Shared Function Natpisi(ByVal c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is Label OrElse TypeOf k Is TextBox, {k.Text}, Natpisi(k)))
    End Function

    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Taster As Keys, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            If v IsNot Nothing Then Aktivna(Ekran).Text = v
            Pritisni(Ekran, Taster)
        Next
    End Sub

    ' The rows of the report viewer the screen opened, one string a row.
    Private Shared Function Izvestaj(ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Redovi As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ' Unit (when given), March 2024, Prikazi.
    Private Shared Sub Prikazi(ByVal p As Form, ByVal Oe As String)
        If Oe IsNot Nothing Then SqlStandIn.Kontrola(p, "txtOrgEd").Text = Oe
        CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 3, 1)
        CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2024, 3, 31)
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
    End Sub

    Private Shared Function Poraka(ByVal Kod As String) As String
        Return WTrgP.ResNasi.ResPorDaj().GetStrRob(Kod)
    End Function

    Private Shared Function Br(ByVal v As Object) As String
        Return CDec(v).ToString("0.00")
    End Function

    <Fact>
    Public Sub ProdazbaPoFakturiIArtikliBaraEdinica()
        Dim Redovi() As String = Nothing
        ' a-prod_per_art: without a unit the program asks for one; unit 47 in March 2024 gives its two
        ' invoices' items.
        VoMaska(Of WTrgP.PodgProdArt)("a-prod_per_art",
            Sub(p)
                Prikazi(p, Nothing)
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & Br(r.Cells("Kolic").Value) & " " & Br(r.Cells("IznosSoDanok").Value))
            End Sub)
        Assert.Equal({Poraka("VnOrgEd")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_ProdPoArt_Jallalor @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"1 000001 001001 5.00 262.50", "1 000001 001002 2.00 126.00", "2 000002 001001 3.00 173.25"}, Redovi)
    End Sub

    <Fact>
    Public Sub SpisokNaFakturiNaEdinicata()
        Dim Redovi() As String = Nothing
        ' a-spis_fakt: unit 47 in March 2024: its two invoices with their value and tax.
        VoMaska(Of WTrgP.PodgProdArt)("a-spis_fakt",
            Sub(p)
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Kup").Value & " " & Br(r.Cells("Iznos").Value) & " " & Br(r.Cells("Danok").Value) & " " & Br(r.Cells("IznosSoDanok").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_SpisokNaFakturi @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"1 000001 370.00 18.50 388.50", "2 000002 165.00 8.25 173.25"}, Redovi)
    End Sub

    <Fact>
    Public Sub ProdazbaSoferiMagaciniPoArtikl()
        Dim Redovi() As String = Nothing
        ' a-prod_sofmag: without a unit or warehouse the program asks for one; unit 47 in March 2024
        ' sold 8 of flour 001001 and 2 of sugar 001002.
        VoMaska(Of WTrgP.PodgProdArt)("a-prod_sofmag",
            Sub(p)
                Prikazi(p, Nothing)
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Art").Value & " " & Br(r.Cells("Kolic").Value) & " " & Br(r.Cells("Iznos").Value))
            End Sub)
        Assert.Equal({Poraka("VnGOrgEd")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_ProdPoArt_Carsav @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"001001 8.00 415.00", "001002 2.00 120.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub DnevenIzvestajPoDistributer()
        Dim Redovi() As String = Nothing
        ' a-dnizvdistr_PP: unit 47 in March 2024, carrier 000001: what it carried per article.
        VoMaska(Of WTrgP.PodgProdArt)("a-dnizvdistr_PP",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtPrev").Text = "000001"
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Prev").Value & " " & r.Cells("Sifra_Art").Value & " " & Br(r.Cells("Kolic").Value) & " " & Br(r.Cells("IznosSoDanok").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_DnevenIzvZaDistr @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"000001 001001 8.00 435.75", "000001 001002 2.00 126.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub LagerListaSoPrometotNaEdinicata()
        Dim Redovi() As String = Nothing
        ' a-izvprom_PP: unit 47 in March 2024: received, sold and left per article.
        VoMaska(Of WTrgP.PodgProdArt)("a-izvprom_PP",
            Sub(p)
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Art").Value & " " & Br(r.Cells("Vlez").Value) & " " & Br(r.Cells("Izlez").Value) & " " & Br(r.Cells("Saldo").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Promet_Magacin @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"001001 20.00 8.00 12.00", "001002 10.00 2.00 8.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub StasaniFakturiNaKupuvacot()
        Dim Redovi() As String = Nothing
        ' a-stasani_fakt: buyer 000001 in December 2026: F-100 of 1180 due on 31.12., 500 paid.
        VoMaska(Of WTrgP.PodgStasaniFakt)("a-stasani_fakt",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtKomintOd").Text = "000001"
                SqlStandIn.Kontrola(p, "txtKomintDo").Text = "000001"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Kup").Value & " " & Br(r.Cells("Dolzi").Value) & " " & Br(r.Cells("Pobaruva").Value) & " " & Br(r.Cells("Saldo").Value) & " " & Br(r.Cells("Dospeano").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_StasaniFakturi @Datum_DokOd=", Sql.Log())
        Assert.Equal({"000001 1180.00 500.00 680.00 680.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub ProdazbaPoBrojotNaObjekti()
        Dim Redovi() As String = Nothing
        ' a-prod_obj_brojn: unit 47 in March 2024: flour went to two buyers, sugar to one.
        VoMaska(Of WTrgP.PodgProdPoObj)("a-prod_obj_brojn",
            Sub(p)
                Prikazi(p, "47")
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Art").Value & " " & r.Cells("BrojObj").Value & " " & Br(r.Cells("Kolic").Value) & " " & Br(r.Cells("Iznos").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_ProdPoKomObj @KojIzv='A', @Sifra_OE=47,", Sql.Log())
        Assert.Equal({"001001 2 8.00 415.00", "001002 1 2.00 120.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub PregledNaDnevnikotNaKomintent()
        Dim Redovi() As String = Nothing
        ' a-preg_dnev: events of March 2024 of client 000001: the reminder 4701 and its next step.
        VoMaska(Of WTrgP.PodgPreglDnAkt)("a-preg_dnev",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtKomint").Text = "000001"
                CType(SqlStandIn.Kontrola(p, "txtDatAkt"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDatAktDo"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 31)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Function(r) r.Cells("IdDnevnik").Value & " " & r.Cells("Tip_Akt").Value & " " & r.Cells("Opis_Akt").Value & " " & r.Cells("Tip_SlAkt").Value)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PreglDnevnik @Sifra_Kup='000001', @Datum_AktOd=", Sql.Log())
        Assert.Equal({"4701 O Opomena za F-1 T"}, Redovi)
    End Sub

    <Fact>
    Public Sub IzvestajZaNaplataSoTrosociteNaEdinicata()
        Dim Redovi() As String = Nothing
        ' a-izv_zanaplata: unit 47 in March 2024, 5 %: sales of 535 without tax and 100 of travel costs.
        VoMaska(Of WTrgP.PodgIzvNaplata)("a-izv_zanaplata",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "47"
                SqlStandIn.Kontrola(p, "txtProc").Text = "5"
                CType(SqlStandIn.Kontrola(p, "txtDatOd"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDatDo"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 31)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_OE").Value & " " & Br(r.Cells("Prodazba").Value) & " " & Br(r.Cells("Trosoci").Value))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_IzvZaTrosPatnik @Datum_Dok_Od=", Sql.Log())
        Assert.Equal({"47 535.00 100.00"}, Redovi)
    End Sub

    ' The rows of the grid view ("Ekran") the screen opened: the named columns of each row.
    Private Shared Function Mreza(ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Dg As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Dg.BindingContext(Dg.DataSource, Dg.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) If(TypeOf r(k) Is Decimal, Br(r(k)), Convert.ToString(r(k)))))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub SpecifikacijaNaPeriodicniCenovnici()
        Dim Redovi() As String = Nothing
        ' a-spec_percen: type 2 in March 2024, price kind 1: unit 47's list with flour at 58 (catalogue
        ' 65) and sugar at 66 (70); by article with price kind 3 the program refuses.
        VoMaska(Of WTrgP.PodgPreglPerCen)("a-spec_percen",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtTipPerCen").Text = "2"
                SqlStandIn.Kontrola(p, "txtTipCen").Text = "1"
                Prikazi(p, Nothing)
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_OE").Value & " " & r.Cells("Sifra_Art").Value & " " & Br(r.Cells("KatCena").Value) & " " & Br(r.Cells("Cena").Value) & " " & Br(r.Cells("ProcRazl").Value))
                CType(SqlStandIn.Kontrola(p, "optPoArt"), RadioButton).Checked = True
                SqlStandIn.Kontrola(p, "txtTipCen").Text = "3"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Equal({Poraka("TipCen2ili1")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_SpecPerCenCeni @Sifra_TipC=2, @Datum_Od=", Sql.Log())
        Assert.Equal({"47 001001 65.00 58.00 -10.77", "47 001002 70.00 66.00 -5.71"}, Redovi)
    End Sub

    <Fact>
    Public Sub ZalihaPoPeriodicenCenovnik()
        Dim Redovi() As String = Nothing
        ' a-zal-po-percen: without a price-list type the program asks for one; type 2 on 20.3.2024 in
        ' unit 47: 12 of flour at 58 and 8 of sugar at 66.
        VoMaska(Of WTrgP.PodgZalihaPoPerC)("a-zal-po-percen",
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(p, "chNaDatum"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 20)
                SqlStandIn.Kontrola(p, "txtTipPerCen").Text = "2"
                Dim l = CType(SqlStandIn.Kontrola(p, "lstOrgEd"), CheckedListBox)
                l.SetItemChecked(Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = "47"), True)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Mreza("Sifra_OE", "Sifra_Art", "Zaliha", "Cena", "Vrednost")
            End Sub)
        Assert.Equal({Poraka("VnSifCen")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_Zaliha_PoPerCenovnik @KoiOe=", Sql.Log())
        Assert.Equal({"47 001001 12 58.00 696", "47 001002 8 66.00 528"}, Redovi.Where(Function(r) Not r.StartsWith(" ")).ToArray())
    End Sub

    <Fact>
    Public Sub CenovnikSoZalihaNaDatum()
        Dim Redovi() As String = Nothing
        ' a-cen_so_zal: without a unit the program asks for one; unit 47 on 20.3.2024 without tax:
        ' 12 of flour (55, retail 65 less 5 %) and 8 of sugar (60, 70).
        VoMaska(Of WTrgP.PodgCenSoZal)("a-cen_so_zal",
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "47"
                CType(SqlStandIn.Kontrola(p, "chNaDatum"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chDanok"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 20)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Art").Value & " " & Br(r.Cells("Zaliha").Value) & " " & Br(r.Cells("Cena1").Value) & " " & Br(r.Cells("Cena2").Value))
            End Sub)
        Assert.Equal({Poraka("VnOrgEd")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_Zaliha_SoCenovnik @Koi_OE='47',", Sql.Log())
        Assert.Equal({"001001 12.00 55.00 61.90", "001002 8.00 60.00 66.67"}, Redovi)
    End Sub

    <Fact>
    Public Sub ZatvorenaFakturaSeOtvoraZaIsporaka()
        Dim Pred() As String = Nothing, Posle() As String = Nothing, Prazno As String = ""
        ' a-obrotvfri: unit 47, type 110, March 2024: Obrabotka with nothing marked says so; the
        ' closed invoice 47-110/2, marked "+", is opened again and no longer listed.
        VoMaska(Of WTrgP.ObrStatFra)("a-obrotvfri",
            Sub(e)
                Dim Lista = CType(SqlStandIn.Kontrola(e, "lstFra"), WTrgP.NasLstEd)
                Dim Redovi = Function() Enumerable.Range(1, Lista.Items.Count).Select(Function(r) Lista.Pole("celbrlst", r).Trim()).Where(Function(x) x <> "").ToArray()
                SqlStandIn.Kontrola(e, "txtSifra_Oe").Text = "47"
                SqlStandIn.Kontrola(e, "txtSifra_Dok").Text = "110"
                CType(SqlStandIn.Kontrola(e, "txtDatOd"), DateTimePicker).Value = New Date(2024, 3, 1)
                CType(SqlStandIn.Kontrola(e, "txtDatDo"), DateTimePicker).Value = New Date(2024, 3, 31)
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Prazno = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                Pred = Redovi()
                Lista.OdiNaRedicaKolona(1, "oklst")
                SqlStandIn.Kontrola(e, "txtOk").Text = "+"
                Lista.OdiNaRedicaKolona(2, "oklst")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(e, "cmdPredlozi"), Button).PerformClick()
                Posle = Redovi()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("NEMA DOKUMENTI ZA ZATVARAWE", Prazno.Trim())
        Assert.Equal({"47-110/2"}, Pred)
        Assert.Empty(Posle)
        Assert.Contains("EXEC sp_Stavi_StatusDok @Sifra_OE='47', @Sifra_Dok='110', @Broj_Dok='2', @Dokr_Stat='R'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaLotBroj()
        Dim Redovi() As String = Nothing
        ' a-kart_nalot: without a lot the program asks for one; lot L-4701 in unit 47, all dates:
        ' 20 received, 5 and 3 sold, 12 left.
        VoMaska(Of WTrgP.PodgKartLot)("a-kart_nalot",
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                SqlStandIn.Kontrola(p, "txtLot").Text = "L-4701"
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "47"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = Izvestaj(Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & Br(r.Cells("Vlez").Value) & " " & Br(r.Cells("Izlez").Value) & " " & Br(r.Cells("Saldo").Value))
            End Sub)
        Assert.Equal({Poraka("VnLotBr")}, Poraki.ToArray())
        Assert.Contains("EXEC sp_Kartica_LotBroevi @LotBroj='L-4701', @Sifra_Oe=47,", Sql.Log())
        Assert.Equal({"132/1 20.00 0.00 20.00", "110/1 0.00 5.00 15.00", "110/2 0.00 3.00 12.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub PromenaNaCeniSporedSemataNaMarza()
        Dim Problemi() As String = Nothing, Cena As Object = Nothing
        ' a-grppromcenasemamarza: juice 002001 in the shops
        ' (PL) by scheme 5 (15 %): 50 + 15 % = 57.50 against 75 is -23.33 %, outside -7..7, so it is
        ' not carried out and listed; with -30 it is, and goes to CenGrOrg.
        VoMaska(Of WTrgP.ObrPromCenaSemaMarza)("a-grppromcenasemamarza",
            Sub(e)
                SqlStandIn.Kontrola(e, "txtGOrgEd").Text = "PL"
                SqlStandIn.Kontrola(e, "txtSifArtOd").Text = "002001"
                SqlStandIn.Kontrola(e, "txtSifArtDo").Text = "002001"
                SqlStandIn.Kontrola(e, "txtGrpMarza").Text = "5"
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Problemi = Mreza("Sif_GrOrg", "Sifra_Art", "StaraCena", "NovaCena", "Proc_Prom")
                SqlStandIn.Kontrola(e, "txtMinZgol").Text = "-30"
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Cena = New System.Data.SqlClient.SqlCommand("SELECT Cena FROM CenGrOrg WHERE Sifra_Art = '002001' AND Sif_GrOrg = 'PL'", CType(GetType(WTrgP.MeniAktSite).Assembly.GetType("WTrgP.modPrv").GetField("cn").GetValue(Nothing), System.Data.SqlClient.SqlConnection)).ExecuteScalar()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"PL 002001 75.00 57.50 -23.33"}, Problemi.Where(Function(r) r.Trim() <> "").ToArray())
        Assert.Contains("EXEC sp_PromCena_SemaNaMarza @Sif_GrOrg='PL', @Sifra_Podg=NULL, @Sifra_Gr=NULL, @Kto=NULL, @Sifra_Art_Od='002001', @Sifra_Art_Do='002001', @Grupa_Marza='5', @MaxZgolProc='7', @MaxNamalProc='-30'", Sql.Log())
        Assert.Equal(57.5D, CDec(Cena))
    End Sub

    <Fact>
    Public Sub NesprovedeniPromeniNaCeni()
        Dim Redovi() As String = Nothing
        ' a-pregl_nesprovpromC: March 2024, group PL: flour's change of 15.3.2024 (55 to 44.28).
        VoMaska(Of WTrgP.PodgNesprovC)("a-pregl_nesprovpromC",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtGOrgEd").Text = "PL"
                Prikazi(p, Nothing)
                Redovi = Mreza("Sif_GrOrg", "Sifra_Art", "StaraCena", "NovaCena", "Proc_Prom")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregl_RazlCeniProbl @Sif_GrOrg='PL', @Datum_Od=", Sql.Log())
        Assert.Equal({"PL 001001 55.00 44.28 -19.49"}, Redovi.Where(Function(r) r.Trim() <> "").ToArray())
    End Sub

    <Fact>
    Public Sub PerCenovnikRedovenOdbivaTipBezFiksniCeni()
        ' a-percenceniredov: type 1 is a price list of price kind 1, not of fixed prices (kind 2): the
        ' program refuses it.
        VoMaska(Of WTrgP.MaskPerCenCeniRedov)("a-percenceniredov",
            Sub(m)
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtTipPerCen")
                Pole.Focus()
                Pole.Text = "1"
                m.SelectNextControl(Pole, True, True, True, True)
                Application.DoEvents()
            End Sub)
        Assert.Equal({Poraka("PerCenovnikTip2")}, Poraki.Distinct().ToArray())
    End Sub

    ' Types Tekst into the named field and moves on, so that its Validated handler takes it.
    Private Shared Sub VnesiPole(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub PerCenovnikSoFiksniCeniSeZacuvuvaIPovtornoOtvora()
        Dim Posle() As String = Nothing
        ' a-tippercen: type 47 of fixed prices (price kind 2); a-percenceniredov: from 1.3.2024 flour at
        ' 60, saved (F8) and reopened by type and date.
        VoMaska(Of WTrgP.MaskTipPerCenovnik)("a-tippercen",
            Sub(m)
                VnesiPole(m, "txtSifra", "47")
                VnesiPole(m, "txtIme", "Fiksni ceni PP")
                VnesiPole(m, "txtTipCen", "2")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
            End Sub)
        Dim Otvori = Sub(m As Form)
                         Dim d = CType(SqlStandIn.Kontrola(m, "txtDatumOd"), DateTimePicker)
                         d.Focus()
                         d.Value = New Date(2024, 3, 1)
                         VnesiPole(m, "txtTipPerCen", "47")
                     End Sub
        VoMaska(Of WTrgP.MaskPerCenCeniRedov)("a-percenceniredov",
            Sub(m)
                Otvori(m)
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstPerCenCeniRedov"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(1, "art")
                SqlStandIn.Kontrola(m, "txtSifArt").Text = "001001"
                Lista.OdiNaRedicaKolona(1, "prodcenanova")
                SqlStandIn.Kontrola(m, "txtProdCenaNova").Text = "60"
                Lista.OdiNaRedicaKolona(2, "art")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
            End Sub)
        VoMaska(Of WTrgP.MaskPerCenCeniRedov)("a-percenceniredov",
            Sub(m)
                Otvori(m)
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstPerCenCeniRedov"), WTrgP.NasLstEd)
                Posle = Enumerable.Range(1, Lista.Items.Count).Select(Function(r) Lista.Pole("art", r).Trim() & "|" & Lista.Pole("prodcenanova", r).Trim()).Where(Function(x) x <> "|").ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_ZacuvajPerCenCeniRedov @Sifra_TipC='47', @Datum_Od='2024-03-01", Sql.Log())
        Assert.Equal({"001001|60.00"}, Posle)
    End Sub
End Class
