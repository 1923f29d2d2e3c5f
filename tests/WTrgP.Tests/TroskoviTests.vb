' Drives the costing screens through their own controls, as a user would, against the seeded data,
' then checks what comes back: field and label text, grid rows, report rows, program messages, and
' the statement text in Sql.Log(). Vnesi, VnesiDatum and VnesiRed set a value and then move the
' focus on, so the screen's validation and lookups run before the next step. RedoviLista and
' Izvestaj turn grids into "|"-joined strings with ".0000" removed, so the asserts compare plain
' text. SoPoraki opens a menu code and also collects the messages the program shows through
' MsgOpst. Most tests save with cmdPotv and then type the same key again, so the reloaded fields
' show what was stored.
Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Costing: cost norms, the plan of the work by parcel and crop, prices and norms of the
''' kinds of cost, and the cost prices of finished products that compute from them (seed
''' 98b-troskovi.sql).
''' </summary>
<Collection("WTrgP")>
Public Class TroskoviTests
    ''' <summary>
    ''' The collection fixture that xUnit passes to the constructor. Its Log() returns the statement
    ''' text the screens sent, which tests search as a substring with Assert.Contains.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Passed to every VoEkran call, and every test asserts it is empty at the end. xUnit builds a
    ''' new instance for each test, so the list starts empty in each one.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Focus is taken first so the field is the active control. SelectNextControl (forward, tab
        ' stops only, nested, wrap) then leaves it, which raises the Leave, Validating and
        ' Validated events its handlers react to.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Sets a date field as a user picks it and moves on.</summary>
    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        ' The cast means the named control must be a DateTimePicker, and any other control type
        ' throws. Focus, set and leave follow the same pattern as Vnesi, so the picker's leave
        ' handlers see the new Value.
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), DateTimePicker)
        Pole.Focus()
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        ' PerformClick raises the button's Click handler directly, in place of a mouse press.
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>Types a row of a NasLstEd grid cell by cell, then leaves the row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Lista As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Koloni, Polinja and Vrednosti are parallel arrays indexed together. A shorter Polinja or
        ' Vrednosti throws IndexOutOfRangeException.
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Moving to the cell first makes the grid bind its editing field to that row and
            ' column; the value is then written into that field.
            l.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Moves to a different row (row 1 when Red is 2, row 2 when Red is 1) at the first column,
        ' so the typed row is left and the grid handles the finished row. For example, with Red =
        ' 2 the cursor goes to row 1.
        l.OdiNaRedicaKolona(If(Red = 1, 2, 1), Koloni(0))
    End Sub

    ''' <summary>A NasLstEd grid's filled rows as "col1|col2|...", without trailing ".0000".</summary>
    Private Shared Function RedoviLista(ByVal Ekran As Form, ByVal Lista As String, ByVal ParamArray Koloni As String()) As String()
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), WTrgP.NasLstEd)
        ' Rows are read 1 to BrojNaRedici. A row whose joined text is only separators (for example
        ' "||" for three blank columns) trims to "" and is dropped. Replace removes ".0000"
        ' wherever it occurs, so "80.0000" becomes "80", while "35.5000" stays as it is.
        Return Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) l.Pole(k, r).Replace(".0000", "")))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>The rows of the open report grid (IzvPreglOpst), the given columns joined by "|"; closes it.</summary>
    Private Shared Function Izvestaj(ByVal Prva As String, ByVal ParamArray Koloni As String()) As String()
        ' Single() throws if no report window is open, or if more than one is. That is why this
        ' method closes the report before it returns.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' The rows are read through the grid's CurrencyManager as DataRowView, so they are the
        ' bound rows in their current order. A row is kept only when its Prva column is non-empty;
        ' Convert.ToString turns DBNull into "", so such rows fall out.
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Convert.ToString(r(Prva)) <> "").
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Opens a menu code and runs Akcija on its screen; the program's own messages (MsgOpst) come back.</summary>
    Private Function SoPoraki(ByVal Kod As String, ByVal Akcija As Action(Of Form)) As String()
        ' Collects, in the order shown, the text of each MsgOpst message passed to the third
        ' callback. The shared Poraki list is still handed over, so the test can assert it stays
        ' empty.
        Dim Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                ' The screen is opened straight from the menu code with blank and Nothing
                ' arguments. It is closed after Akcija, so the next test starts without it.
                Dim f As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                Akcija(f)
                f.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Return Poraka.ToArray()
    End Function

    ''' <summary>The error the screen's ErrorProvider (GreskaProv) shows beside a field.</summary>
    Private Shared Function Greska(ByVal Ekran As Form, ByVal Pole As String) As String
        ' Reads the screen's non-public instance field GreskaProv by reflection. If a screen has
        ' no such field, GetField returns Nothing and the call fails with NullReferenceException.
        ' GetError returns "" when no error is set on the control.
        Dim Prov = CType(Ekran.GetType().GetField("GreskaProv", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Ekran), ErrorProvider)
        Return Prov.GetError(SqlStandIn.Kontrola(Ekran, Pole))
    End Function

    Private Shared Function Tekst(ByVal Kluc As String) As String
        ' Looks up a text by key: it reads the shared field resTek of ModPrv by reflection and
        ' calls its GetStrRob late-bound through CallByName. The tests compare the result with the
        ' error shown beside a field.
        Return CStr(CallByName(SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing), "GetStrRob", CallType.Method, Kluc))
    End Function

    Private Shared Function Por(ByVal Kluc As String) As String
        ' Message text by key, used to build the exact MsgOpst text a test expects.
        Return WTrgP.ResNasi.ResPorDaj().GetStrRob(Kluc)
    End Function

    <Fact>
    Public Sub NormaZaPresmetkaSeZacuvuvaIPovtornoOtvora()
        ' The local Greska hides the shared function of the same name, so the call below has to
        ' name it as TroskoviTests.Greska.
        Dim Postoecka As String = Nothing, Nova As String = Nothing, Greska As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskNormPresmTros)(Poraki, SqlStandIn.Meni("a-normpresmtros"),
            Sub(m)
                ' Sowing has no sub-operation 9: the field is marked with the program's "nepostoi".
                Vnesi(m, "txtSif_Oper", "38")
                Vnesi(m, "txtPodOperac", "9")
                Greska = TroskoviTests.Greska(m, "txtPodOperac")
                ' Types the five key fields in the same order each time; only Uslovi changes. The
                ' test then reads the loaded fields, so it depends on the full key bringing up any
                ' stored norm.
                Dim Kluc = Sub(Uslovi As String)
                               Vnesi(m, "txtSif_Oper", "38")
                               Vnesi(m, "txtPodOperac", "1")
                               Vnesi(m, "txtSifra_MasVid", "1")
                               Vnesi(m, "txtSif_RabMesto", "1")
                               Vnesi(m, "txtUslovi", Uslovi)
                           End Sub
                ' The seeded norm: sowing with a tractor in conditions 1, 900 a hectare.
                Kluc("1")
                Postoecka = SqlStandIn.Kontrola(m, "lblImePodOperac").Text & "|" & SqlStandIn.Kontrola(m, "txtCenaIzvrsenaKolic").Text
                ' The form is reset before the second key is typed.
                Klikni(m, "cmdPonisti")
                ' A new one for conditions 2.
                Kluc("2")
                Vnesi(m, "txtCenaIzvrsenaKolic", "1100")
                Klikni(m, "cmdPotv")
                ' Typing key 2 again after the save reloads the record, so reading 1100 back shows
                ' it was stored and not just left in the field.
                Kluc("2")
                Nova = SqlStandIn.Kontrola(m, "txtCenaIzvrsenaKolic").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(Tekst("nepostoi"), Greska)
        Assert.Equal("Seidba psenica|900", Postoecka.Replace(".0000", ""))
        Assert.Equal("1100", Nova.Replace(".0000", ""))
        ' The sub-operation type and the hourly price were never typed, and the expected statement
        ' carries them as 0.
        Assert.Contains("EXEC sp_ZacuvajNormPresmTros @Sif_Oper=38, @Sif_PodOper=1, @Sifra_MasVid=1, @Sif_RabMesto=1, @Uslovi='2', @Sifra_MasVidPrikl=0, @CenaPoCas=0, @CenaIzvrsenaKolic=1100", Sql.Log())
    End Sub
    <Fact>
    Public Sub PlanNaParcelaSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String = Nothing
        Dim Poraka = SoPoraki("a-pog-plan-tros",
            Sub(m)
                ' Key of a plan row: year, cost place, crop and harvest number, typed in this
                ' order both before the save and again to reload.
                Dim Kluc = Sub()
                               Vnesi(m, "txtGodina", "2027")
                               Vnesi(m, "txtSifra_TrosM", "38")
                               Vnesi(m, "txtSifra_Div", "38")
                               Vnesi(m, "txtRbrZetva", "1")
                           End Sub
                Kluc()
                ' Parcel 38 has 100 ha: 120 is refused with the program's message.
                Vnesi(m, "txtKolicKapac", "120")
                ' Exactly one capacity message is expected in total, the one for 120. Entering 90
                ' must not raise another.
                Vnesi(m, "txtKolicKapac", "90")
                Vnesi(m, "txtKolicPrinos", "450")
                Vnesi(m, "txtZabeleska", "Psenica 2027")
                Klikni(m, "cmdPotv")
                Kluc()
                Posle = String.Join("|", {"lblIme_TrosM", "lblIme_Div", "txtKolicKapac", "txtKolicPrinos", "txtZabeleska"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text.Replace(".0000", "")))
                Klikni(m, "cmdPonisti")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({Por("nadm-kapac")}, Poraka)
        Assert.Equal("Parcela 38|Psenica|90|450|Psenica 2027", Posle)
        Assert.Contains("EXEC sp_ZacuvajPlanTrosM @Godina=2027, @Sifra_TrosM=38, @Sifra_Div=38, @RbrZetva=1, @KolicKapac=90, @KolicPrinos=450, @Zabeleska='Psenica 2027'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PlanNaParcelaNadKapacitetSeZacuvuvaSoKapacitetot()
        Dim Prikazano As String = Nothing
        Dim Poraka = SoPoraki("a-pog-plan-tros",
            Sub(m)
                Vnesi(m, "txtGodina", "2030")
                Vnesi(m, "txtSifra_TrosM", "38")
                Vnesi(m, "txtSifra_Div", "38")
                Vnesi(m, "txtRbrZetva", "1")
                ' Parcel 38 has 100 ha: 120 is refused and the field shows the capacity, which is saved.
                Vnesi(m, "txtKolicKapac", "120")
                ' Read right after the refused value. The field holds the parcel's capacity of
                ' 100, and the save below sends that value as the field's text "100.0000".
                Prikazano = SqlStandIn.Kontrola(m, "txtKolicKapac").Text.Replace(".0000", "")
                Vnesi(m, "txtKolicPrinos", "500")
                Klikni(m, "cmdPotv")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({Por("nadm-kapac")}, Poraka)
        Assert.Equal("100", Prikazano)
        ' The expected text stops after @KolicPrinos=500, so the substring match does not check
        ' the remark.
        Assert.Contains("EXEC sp_ZacuvajPlanTrosM @Godina=2030, @Sifra_TrosM=38, @Sifra_Div=38, @RbrZetva=1, @KolicKapac=100.0000, @KolicPrinos=500,", Sql.Log())
    End Sub

    <Fact>
    Public Sub PlanPoTroskovniMestaVoTabela()
        Dim Prethodno As String() = Nothing, Posle As String() = Nothing, Predlozeni As String() = Nothing
        Dim Poraka = SoPoraki("a-plan_tros_mest",
            Sub(m)
                Dim Kluc = Sub()
                               ' The year field here is a date picker; 1 January 2028 is picked,
                               ' and the statement then carries @Godina=2028.
                               VnesiDatum(m, "txtGodina", New Date(2028, 1, 1))
                               Vnesi(m, "txtRbr", "2")
                           End Sub
                Kluc()
                ' Predlozi lists unit 1's parcels; parcel 38's earlier harvests show below; 150 ha on
                ' its 100 is refused.
                Vnesi(m, "txtOrgEd", "1")
                ' Predlozi fills lstStavki with the unit's cost places, read here as code and
                ' name.
                Klikni(m, "btnPredl")
                Predlozeni = RedoviLista(m, "lstStavki", "siftrosm", "imetrosm")
                ' Choosing parcel 38 in row 2 fills lstStavki2 with its earlier harvests. The 150
                ' entered for capacity, above the parcel's 100, gives the test's single capacity
                ' message.
                VnesiRed(m, "lstStavki", 2, {"sifdiv", "kapac"}, {"txtSifra_Div", "txtKapacitet"}, {"38", "150"})
                Prethodno = RedoviLista(m, "lstStavki2", "siftrosm", "sifdiv", "rbrzetva", "kapac", "prinos")
                ' Row 2 is typed again with 60, 300 and "Vtora" before saving; these are the
                ' values the statement and the reloaded row must show.
                VnesiRed(m, "lstStavki", 2, {"kapac", "prinos", "zabel"}, {"txtKapacitet", "txtPrinos", "txtZabeleska"}, {"60", "300", "Vtora"})
                Klikni(m, "cmdPotv")
                Kluc()
                Posle = RedoviLista(m, "lstStavki", "siftrosm", "imetrosm", "sifdiv", "imediv", "kapac", "prinos", "zabel")
                Klikni(m, "cmdPonisti")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({Por("nadm-kapac")}, Poraka)
        Assert.Equal({"1|Farma Sever", "38|Parcela 38"}, Predlozeni)
        Assert.Equal({"38|38|1|80|400"}, Prethodno)
        Assert.Equal({"38|Parcela 38|38|Psenica|60|300|Vtora"}, Posle)
        ' Unlike the single-record plan screen, this statement quotes the cost place and crop
        ' codes. The match is literal, so the quoting counts.
        Assert.Contains("EXEC sp_ZacuvajPlanTrosM @Godina=2028, @RbrZetva=2, @Sifra_TrosM='38', @Sifra_Div='38', @KolicKapac=60, @KolicPrinos=300, @Zabeleska='Vtora'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaPlanotPoTroskovniMesta()
        Dim Redovi As String() = Nothing
        Dim Poraka = SoPoraki("a-pergled_plan_tros_mest",
            Sub(p)
                ' A year before 2010 is refused with the program's message.
                Vnesi(p, "txtGodina", "2009")
                ' With year 2009 the report is refused with a message, and no report window is
                ' opened, which the later Single() in Izvestaj relies on.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtGodina", "2026")
                Vnesi(p, "txtTrosM", "38")
                Klikni(p, "cmdPrikazi")
                ' Sifra_TrosM is passed both as the filter column and as an output column, so only
                ' rows with a cost place are kept.
                Redovi = Izvestaj("Sifra_TrosM", "Godina", "RbrZetva", "Sifra_TrosM", "ImeTrosM", "ImeDiv", "Sifra_Oe", "KolicKapac", "KolicPrinos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({Por("vnesete_validna_godina_2010")}, Poraka)
        Assert.Equal({"2026|1|38|Parcela 38|Psenica|1|80|400"}, Redovi)
        ' The fields left blank reach the procedure as NULL.
        Assert.Contains("EXEC sp_PodigniPlanTrosM @Godina=2026, @RbrZetva=NULL, @Sifra_TrosM=38, @Sifra_Div=NULL, @Sifra_Oe=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub CenaNaVidTrosokOdDatumSeZacuvuvaIPovtornoOtvora()
        Dim Postoecka As String = Nothing, Nova As String = Nothing, Nepostoi As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskTrosVCeni)(Poraki, SqlStandIn.Meni("a-vnes-cen-tros-mest"),
            Sub(m)
                ' No kind of cost 99: the lookup marks the field.
                Vnesi(m, "txtSifra_TrosV", "99")
                ' An unknown code marks the field with the same "nepostoi" text used by the norm
                ' screen.
                Nepostoi = Greska(m, "txtSifra_TrosV")
                Vnesi(m, "txtSifra_TrosV", "40")
                VnesiDatum(m, "txtVazi_Od", New Date(2026, 1, 1))
                Postoecka = SqlStandIn.Kontrola(m, "lblImeSifra_TrosV").Text & "|" & SqlStandIn.Kontrola(m, "txtCena").Text
                Klikni(m, "cmdPonisti")
                Vnesi(m, "txtSifra_TrosV", "40")
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 1))
                Vnesi(m, "txtCena", "35.5")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_TrosV", "40")
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 1))
                Nova = SqlStandIn.Kontrola(m, "txtCena").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(Tekst("nepostoi"), Nepostoi)
        ' Both ".0000" and ".00" are stripped, so the price matches as "30" whichever scale the
        ' field shows.
        Assert.Equal("Voda|30", Postoecka.Replace(".0000", "").Replace(".00", ""))
        ' Parsing with InvariantCulture compares the value rather than its text, so "35.5" and
        ' "35.5000" both pass.
        Assert.Equal(35.5D, Decimal.Parse(Nova, Globalization.CultureInfo.InvariantCulture))
        ' The valid-from date is sent as a quoted literal with milliseconds.
        Assert.Contains("EXEC sp_ZacuvajTrosVCeni @Sifra_TrosV=40, @Vazi_Od='2027-01-01 00:00:00.000', @Cena=35.5", Sql.Log())
    End Sub

    <Fact>
    Public Sub TrosociNaLinijaSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        Dim Poraka = SoPoraki("a-def-tros-vid",
            Sub(m)
                Vnesi(m, "txtSifra_Linija", "38")
                VnesiRed(m, "lstArtTrosVid", 1, {"sifra_TrosV", "normativ", "edm", "zakolku", "vardel"}, {"txtSifra_TrosV", "txtNormativ", "txtZa_EdMera", "txtZa_Kolku", "txtVarDel"}, {"38", "1", "1", "10", "100"})
                ' The same kind of cost twice is refused with the program's message.
                VnesiRed(m, "lstArtTrosVid", 2, {"sifra_TrosV"}, {"txtSifra_TrosV"}, {"38"})
                ' Row 2 is retyped with kind 40 after the refused duplicate. VarDel is not typed,
                ' and both the reloaded row and the statement expect 0 for it.
                VnesiRed(m, "lstArtTrosVid", 2, {"sifra_TrosV", "normativ", "edm", "zakolku"}, {"txtSifra_TrosV", "txtNormativ", "txtZa_EdMera", "txtZa_Kolku"}, {"40", "2", "2", "100"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Linija", "38")
                Posle = RedoviLista(m, "lstArtTrosVid", "sifra_TrosV", "ImeTrosok", "normativ", "edm", "zakolku", "vardel")
            End Sub)
        Assert.Empty(Poraki)
        ' Only the part before the first "#" is compared, trimmed, so any detail the message adds
        ' after it is ignored.
        Assert.Equal({Por("dupla-stavka")}, Poraka.Select(Function(p) p.Split("#"c)(0).Trim()).ToArray())
        Assert.Equal({"38|Struja|1|1|10|100", "40|Voda|2|2|100|0"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajArtTrosVid @Sifra_Linija='38', @Sifra_TrosV=40, @Normativ=2, @Za_EdMera=2, @Za_Kolku=100, @VarDel=0", Sql.Log())
    End Sub

    <Fact>
    Public Sub PlanskaCenaNaGotovProizvod()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgNabCenaGotProizTrosok)(Poraki, SqlStandIn.Meni("a-pregplancena-gp"),
            Sub(p)
                Vnesi(p, "txtArt", "003001")
                Vnesi(p, "txtSifra_Linija", "1")
                ' btnEkran picks on-screen output, which opens the report window that Izvestaj
                ' reads.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' Iznos is quantity times price, for example 0.4 × 38.5 = 15.4 and 0.02 × 250 = 5.
                Redovi = Izvestaj("Sifra", "Vid", "Sifra", "Kolic", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        ' A loaf: 0.4 kg of flour at 38.5 and 0.02 kg of sugar at 45, 0.5 kWh at 8 and 0.02 hours at 250.
        Assert.Equal({"M|001001|0.4|38.5|15.4", "M|001002|0.02|45|0.9", "T|38|0.5|8|4", "T|39|0.02|250|5"}, Redovi)
        Assert.Contains("EXEC sp_PresmNabCenaGotProizTrosoci @Sifra_OeRab=NULL, @Sifra_Art='003001', @Linija=1, @PrikTekCena='D'", Sql.Log())
    End Sub
    <Fact>
    Public Sub NabavnaCenaNaGotovProizvodOdRabotenNalog()
        ' The local Tekst hides the function Tekst, so the success text is fetched through
        ' ResTekDaj directly.
        Dim Tekst As String = Nothing, Ceni As String() = Nothing, Vrednosti As String() = Nothing
        Dim Poraka = SoPoraki("a-presm-nabcen-gp",
            Sub(o)
                ' More than 50 orders at once are refused with the program's message.
                Vnesi(o, "txtOrgEd", "38")
                Vnesi(o, "txtBrDok", "1")
                ' Orders 1 to 100 span more than 50 orders and are refused. Clearing the upper
                ' bound then runs order 1 alone, which the statement shows as @BrojRabN_Od=1.
                Vnesi(o, "txtBrDokDo", "100")
                Klikni(o, "cmdObrabotka")
                Vnesi(o, "txtBrDokDo", "")
                Klikni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        ' Opens the review screen once with price output and once with value output. Each run
        ' hands its report rows to Redovi, and each closes its report before the next opens.
        Dim Pregled = Sub(Vrednost As Boolean, Redovi As Action(Of String()))
                          Sql.VoEkran(Of WTrgP.PodgPreglNabCenaGotProiz)(Poraki, SqlStandIn.Meni("a-pregnabcen-gp"),
                              Sub(p)
                                  Vnesi(p, "txtOrgEd", "38")
                                  VnesiDatum(p, "txtDatumOd", New Date(2027, 2, 1))
                                  VnesiDatum(p, "txtDatumDO", New Date(2027, 2, 28))
                                  CType(SqlStandIn.Kontrola(p, If(Vrednost, "optVrednost", "optCena")), RadioButton).Checked = True
                                  CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                                  Klikni(p, "cmdPrikazi")
                                  Redovi(Izvestaj("Sifra_Art", "Broj_RabN", "Sifra_Art", "Kolic", "Surovini", "NabCena"))
                              End Sub)
                      End Sub
        Pregled(False, Sub(r) Ceni = r)
        Pregled(True, Sub(r) Vrednosti = r)
        Assert.Empty(Poraki)
        Assert.Equal({Por("max-nalozi") & " : 50"}, Poraka)
        Assert.Equal(WTrgP.ResNasi.ResTekDaj().GetStrRob("uspesno"), Tekst)
        ' Order 38/1: 40 kg of flour at 38.5 and 2 kg of sugar at 45 for 100 loaves, 16.30 a loaf.
        Assert.Equal({"1|003801|100|16.3|16.3"}, Ceni)
        Assert.Equal({"1|003801|100|1630|1630"}, Vrednosti)
        Assert.Contains("EXEC sp_PresmNabCenaGotProiz @Sifra_OeRab=38, @BrojRabN_Od=1, @SamoPregl='N'", Sql.Log())
    End Sub
    <Fact>
    Public Sub NabavnaCenaNaEdenNalogNad50()
        ' Order 60 alone (no upper bound) is one order, not a range of more than 50: it runs.
        Dim Tekst As String = Nothing
        Dim Poraka = SoPoraki("a-presm-nabcen-gp",
            Sub(o)
                Vnesi(o, "txtOrgEd", "38")
                Vnesi(o, "txtBrDok", "60")
                Klikni(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        ' No message at all is expected, not even the 50-order limit.
        Assert.Empty(Poraka)
        Assert.Equal(WTrgP.ResNasi.ResTekDaj().GetStrRob("uspesno"), Tekst)
        Assert.Contains("EXEC sp_PresmNabCenaGotProiz @Sifra_OeRab=38, @BrojRabN_Od=60, @SamoPregl='N'", Sql.Log())
    End Sub
    <Fact>
    Public Sub SintetikaPoVidoviNaTrosok()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIzvPoVrstiNaTrosok)(Poraki, SqlStandIn.Meni("a-sintet-vrst-tros"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "38")
                VnesiDatum(p, "txtDatum_Od", New Date(2027, 3, 1))
                VnesiDatum(p, "txtDatum_Do", New Date(2027, 3, 31))
                Vnesi(p, "txtSifTrosM", "38")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' ImeTrosV filters out rows without a kind-of-cost name, such as totals. The
                ' values are kept in the given column order.
                Redovi = Izvestaj("ImeTrosV", "Sifra_TrosV", "ImeTrosV", "Dolzi", "Pobaruva", "Saldo")
            End Sub)
        Assert.Empty(Poraki)
        ' Parcel 38's March: electricity 300, labour 700 less 100 returned.
        Assert.Equal({"38|Struja|300|0|300", "39|Rabotna raka|700|100|600"}, Redovi.Select(Function(r) r.Replace(".00", "")).ToArray())
        ' The expected text ends inside the start-date literal, so the time part and the
        ' parameters after it are not checked.
        Assert.Contains("EXEC sp_Zemj_IzvPoVrstiNaTrosok @Sifra_Oe=38, @GrOrg=NULL, @Sifra_Div=NULL, @Sifra_TrosM=38, @Datum_Od='2027-03-01", Sql.Log())
    End Sub
    <Fact>
    Public Sub SrabotenoPoParceliIOperacii()
        Dim PoParceli As String() = Nothing, PoKulturi As String() = Nothing, Neobraboteni As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIzvParcSrab)(Poraki, SqlStandIn.Meni("a-izv-parc-srab"),
            Sub(p)
                Vnesi(p, "txtOrged", "1")
                VnesiDatum(p, "txtDatumOd", New Date(2026, 12, 1))
                VnesiDatum(p, "txtDatumDo", New Date(2026, 12, 31))
                ' By parcel and operation: the preview.
                Klikni(p, "cmdPrikazi")
                ' The default option shows a report viewer whose rows sit in a DataGridView. The
                ' window must be closed before the next report, because later lookups use
                ' Single().
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                PoParceli = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join("|", {"ImeTrosM", "ImeDiv", "ImeOper", "RabCasovi", "IzvrsenaKolicina"}.Select(Function(k) Convert.ToString(r.Cells(k).Value).Replace(".0000", "")))).ToArray()
                Izv.Close()
                ' By operation and crop: the rows come from the report grid that Izvestaj reads.
                CType(SqlStandIn.Kontrola(p, "optOperKult"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                PoKulturi = Izvestaj("Sif_Oper", "Sif_Oper", "ImeDiv", "RabCasovi", "IzvrsenaKolicina")
                CType(SqlStandIn.Kontrola(p, "optOperParc"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' Neobraboteno is capacity less worked: 200 − 40 = 160 for cost place 1, and 100 −
                ' 0 = 100 for parcel 38.
                Neobraboteni = Izvestaj("Sif_Oper", "Sif_Oper", "Sifra_TrosM", "Kapacitet", "Obraboteno", "Neobraboteno")
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 1's realised work of 11 December 2026 (document 1/91): ploughing 40 of the north farm's 200 in 6 hours.
        Assert.Equal({"Farma Sever|Telinja|Oranje|6|40"}, PoParceli)
        Assert.Equal({"000001|Telinja|6|40"}, PoKulturi)
        Assert.Equal({"000001|1|200|40|160", "000001|38|100|0|100"}, Neobraboteni)
        Assert.Contains("EXEC sp_Izv_OperParc_Srab @Datum_Od='2026-12-01 00:00:00.000', @Datum_Do='2026-12-31 00:00:00.000', @Sifra_Oe='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SrabotenoPoDenoviIRabotnici()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIzvRabSrab)(Poraki, SqlStandIn.Meni("a-izv-rab-srab"),
            Sub(p)
                Vnesi(p, "txtOrged", "1")
                ' The checkbox is set before Prikazi, and the statement then carries
                ' @Sifra_Div=NULL.
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' The viewer's grid rows are read without filtering, so the grid must hold exactly
                ' the one expected row.
                Redovi = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join("|", {"ImeRab", "ImeOper", "ImeTrosM", "ImeMas", "RabCasovi", "IzvrsenaKolicina"}.Select(Function(k) Convert.ToString(r.Cells(k).Value).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Petar Petrovski|Oranje|Farma Sever|Pecka 1|6|40"}, Redovi)
        Assert.Contains("EXEC sp_Izv_Rab_Srab @Sifra_Oe='1', @Sifra_Div=NULL", Sql.Log())
    End Sub
End Class
