Imports System.IO
Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The report screens of the material area (IzvMater*, IzvWHM, IzvPopis, IzvPlan) whose option, Konfig
''' setting or default run called a procedure the stand-in lacked: each screen opened from its menu code,
''' the filters typed, the option chosen (a Konfig column set first as a-konfigizm would, and set back),
''' then Prikazi; the rows read back from the report window. The rows come from
''' seed/99k-izvmater3.sql (unit 97, May 2029, client 009701, articles 97xxxx).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMater3OpcTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>Printer is UrediTests' CUPS queue Labeli, which keeps each printed job in its spool.</summary>
    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Stampac = Printer
        ' The pointer goes to the screen's corner, away from the main menu's entries (see UnvOpcTests).
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal p As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    ''' <summary>A month of 2029 (May unless told) in the screen's date fields (txtOd, txtDo).</summary>
    Private Shared Sub Datumi(ByVal p As Form, Optional ByVal Mesec As Integer = 5)
        CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2029, Mesec, 1)
        CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2029, Mesec, 1).AddMonths(1).AddDays(-1)
    End Sub

    ''' <summary>Chooses the output (Ekran: the grid, else the viewer) and presses Prikazi.</summary>
    Private Shared Sub Prikazi(ByVal p As Form, ByVal VoTabela As Boolean)
        Stikliraj(p, If(VoTabela, "btnEkran", "btnPreview"), True)
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
    End Sub

    ''' <summary>The grid's rows ("Ekran"), total rows left out: the given columns joined; the window is closed.</summary>
    Private Shared Function VoTabela(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>
    ''' The viewer's rows ("Preview") on every page (one page a table: the report's, then its
    ''' subreports') that has the given columns, joined; the window is closed.
    ''' </summary>
    Private Shared Function VoPregled(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of String)
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            If Koloni.All(Function(k) Mreza.Columns.Contains(k)) Then
                Rez.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))))
            End If
            Strana += 1
        Loop
        Izv.Close()
        Return Rez.ToArray()
    End Function

    ''' <summary>Sets Konfig columns (name, value pairs; Nothing clears one) as a-konfigizm would.</summary>
    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", If(CObj(Pola(i + 1)), DBNull.Value))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' a-anal_naracki with Konfig firmarpt LANRAVAN: the screen comes with that firm's defaults (open
    ''' orders by article, Ekran); unit 97 and the stock group G97 typed, Prikazi lists order 9701's items
    ''' with what is left and the stock beside them.
    ''' </summary>
    <Fact>
    Public Sub AnalizaNarackiLanravan()
        Dim Redovi As String() = Nothing
        Konfig("firmarpt", "LANRAVAN")
        Try
            Sql.VoEkran(Of WTrgP.PodgAnalNaracki)(Poraki, SqlStandIn.Meni("a-anal_naracki"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p)
                    Vnesi(p, "txtGrOrgTekZal", "G97")
                    Prikazi(p, True)
                    Redovi = VoTabela("Sifra_Art", "Kolic", "Ostanato", "TekZal")
                End Sub)
        Finally
            Konfig("firmarpt", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregled_Narac_Art_LANRAVAN ", Sql.Log())
        Assert.Equal({"970001 12.0000 12 26", "970002 4.0000 4 10"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-anal_naracki with Konfig AN_LimitPoDiv D: "Limit po div" ticked and "N" (over the limit) typed,
    ''' order 9701 shows in division 97 with 009701's limit 1000, its balance 500 and the order's 1652.
    ''' </summary>
    <Fact>
    Public Sub AnalizaNarackiSoLimitPoDivizija()
        Dim Redovi As String() = Nothing
        Konfig("AN_LimitPoDiv", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgAnalNaracki)(Poraki, SqlStandIn.Meni("a-anal_naracki"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p)
                    Stikliraj(p, "chLimitPoDiv", True)
                    Vnesi(p, "txtKojLimit", "N")
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Redovi = VoTabela("Broj_Nar", "Sifra_Div", "Iznos", "Limit_Div", "Saldo_Div", "Nadminat")
                End Sub)
        Finally
            Konfig("AN_LimitPoDiv", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregled_Narac_SaldoDiv ", Sql.Log())
        Assert.Contains("@KoiNarLimit='N'", Sql.Log())
        Assert.Equal({"9701 97 1652 1000.0000 500 D"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-anal_naracki with Konfig BO_Dob D, "Artikli" ticked, Ekran: the ordered articles against the
    ''' partners, order 9701's two articles for 009701.
    ''' </summary>
    <Fact>
    Public Sub AnalizaNarackiArtikliPoPartneri()
        Dim Redovi As String() = Nothing
        Konfig("BO_Dob", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgAnalNaracki)(Poraki, SqlStandIn.Meni("a-anal_naracki"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p)
                    Stikliraj(p, "chArtikli", True)
                    Prikazi(p, True)
                    Redovi = VoTabela("Sifra_Art", "Sifra_Kup", "Kolic", "Iznos")
                End Sub)
        Finally
            Konfig("BO_Dob", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregled_Narac_Art_MTRX ", Sql.Log())
        Assert.Equal({"970001 009701 12 1200", "970002 009701 4 200"}, Redovi)
    End Sub
    ''' <summary>How many times the stand-in has answered 2812 so far.</summary>
    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>
    ''' a-promart for partner 009701 in unit 97, valued, with Konfig SaldoDobVoPromArt D (accounts 2200)
    ''' and Saldo2VoPromArt D (accounts 1200): under the turnover the partner's supplier balance on 2200
    ''' (300 owed, 100 paid) and the balances of its buyer's accounts come from the stand-in.
    ''' </summary>
    <Fact>
    Public Sub PrometArtiklSoSaldoNaPartnerot()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("SaldoDobVoPromArt", "D", "KontaDobVoPromArt", "2200", "Saldo2VoPromArt", "D", "Konta2VoPromArt", "1200")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promart"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtKom", "009701")
                    Datumi(p)
                    Stikliraj(p, "chVred", True)
                    Prikazi(p, False)
                    Redovi = VoPregled("Kto", "Dolzi", "Pobaruva", "Saldo")
                End Sub)
        Finally
            Konfig("SaldoDobVoPromArt", Nothing, "KontaDobVoPromArt", Nothing, "Saldo2VoPromArt", Nothing, "Konta2VoPromArt", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_SaldoKom_PovekeKonta @Sifra_Kup='009701', @Kto='1200'", Sql.Log())
        Assert.Equal({"2200 100 300 200"}, Redovi)
    End Sub
    ''' <summary>
    ''' The same with unit group G97 and no unit (Konfig SaldoDobVoPromArt D): the partner's balance goes
    ''' out with @Sifra_OE NULL instead of the empty unit code stopping the report.
    ''' </summary>
    <Fact>
    Public Sub PrometArtiklSoSaldoZaGrupaOrgEd()
        Konfig("SaldoDobVoPromArt", "D", "KontaDobVoPromArt", "2200")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promart"),
                Sub(p)
                    Vnesi(p, "txtGOrgEd", "G97")
                    Vnesi(p, "txtKom", "009701")
                    Datumi(p)
                    Stikliraj(p, "chVred", True)
                    Prikazi(p, False)
                    VoPregled("Kto")
                End Sub)
        Finally
            Konfig("SaldoDobVoPromArt", Nothing, "KontaDobVoPromArt", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("@KoiKta='2200', @Sifra_OE=NULL, @KoiOE='G97'", Sql.Log())
    End Sub
    ''' <summary>
    ''' a-promtar for the output ledger ("I") in unit 97 with "Podelba 1" ticked: under the turnover by tax
    ''' rate, invoice 9705's 200 at 18 % in first division 97.
    ''' </summary>
    <Fact>
    Public Sub PrometPoTarifiIzlezPoPodelba1()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promtar"),
            Sub(p)
                Vnesi(p, "txtKniga", "I")
                Vnesi(p, "txtOrgEd", "97")
                Datumi(p)
                Stikliraj(p, "chSubRPod1", True)
                Prikazi(p, False)
                Redovi = VoPregled("Sifra_Drg1", "POsn", "BrDok", "Iznos")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"97 18 1 200"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-analmatdok "Po art" with Konfig AmbalPoDok D and "Ambalaza" ticked: unit 97's packaging in May
    ''' 2029, the 4 crates 970009 of receipt 9701 (2 kg).
    ''' </summary>
    <Fact>
    Public Sub AnalizaMatDokSoAmbalaza()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("AmbalPoDok", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p)
                    Stikliraj(p, "chArtikli", True)
                    Stikliraj(p, "chAmbPoDok", True)
                    Prikazi(p, False)
                    Redovi = VoPregled("Sifra_Amb", "Vlez", "Izlez", "Tezina")
                End Sub)
        Finally
            Konfig("AmbalPoDok", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"970009 4 0 2"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-pec_rnal_per, unit 97 for materials (type 971), finished goods (972) and waste (973), June 2029
    ''' without tax: 5 kg of flour used, 20 loaves made, 1 wasted.
    ''' </summary>
    <Fact>
    Public Sub RabotenNalogZaPeriod()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-pec_rnal_per"),
            Sub(p)
                Vnesi(p, "txtOrgEdR", "97")
                Vnesi(p, "txtTDR1", "971")
                Vnesi(p, "txtOrgEdG", "97")
                Vnesi(p, "txtTDG1", "972")
                Vnesi(p, "txtOrgEdS", "97")
                Vnesi(p, "txtTDS1", "973")
                Datumi(p, 6)
                Stikliraj(p, "chDanok", False)
                Prikazi(p, False)
                Redovi = VoPregled("Vid", "Sifra_Art", "Kolic", "Iznos")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"R 970011 5 150", "G 970012 20 240", "S 970012 1 12"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-plan-rab-po-oper: plan 97/9701 loaded and confirmed with printing ("Potvrdi i pecati"): the
    ''' printed plan is read from the stand-in without a fault and goes to the printer.
    ''' </summary>
    <Fact>
    Public Sub PlanPoOperaciiSePecati()
        Dim Pred As Integer = Neuspesni()
        Dim Pecateni As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        Sql.VoEkran(Of WTrgP.MaskPlanRabPoOper)(Poraki, SqlStandIn.Meni("a-plan-rab-po-oper"),
            Sub(m)
                Vnesi(m, "txtOrgEd", "97")
                Vnesi(m, "txtBrPlan", "9701")
                CType(SqlStandIn.Kontrola(m, "cmdPotvPec"), Button).PerformClick()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pecateni + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_IzvPlanRabPoOper @Sifra_Oe=97, @Broj_Plan=9701", Sql.Log())
    End Sub
    ''' <summary>
    ''' a-odjava with Konfig BrzaOdjava D (the quick sign-off) in unit 97 from 31 May 2029, Ekran: each
    ''' article's stock on that day and (the seed's documents all lying after today) nothing in or out since.
    ''' </summary>
    <Fact>
    Public Sub BrzaOdjava()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("BrzaOdjava", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-odjava"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2029, 5, 31)
                    Prikazi(p, True)
                    Redovi = VoTabela("Sifra_Art", "PocSost", "Vlez", "Izlez", "KrajSost")
                End Sub)
        Finally
            Konfig("BrzaOdjava", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_Odjava_View ", Sql.Log())
        Assert.Equal({"970001 28 0 0 28", "970002 10 0 0 10", "970009 4 0 0 4", "970011 0 0 0 0", "970012 0 0 0 0", "970020 0 0 0 0"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-kartart with Konfig SerBrDali D, article 970001 and serial number 97001 typed, May 2029: the card
    ''' lists the receipt and the invoice carrying that number, the subreport the 2 sold to 009701.
    ''' </summary>
    <Fact>
    Public Sub KarticaNaSeriskiBroj()
        Dim Karta As String() = Nothing, Odjava As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("serbrdali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-kartart"),
                Sub(p)
                    Vnesi(p, "txtArt", "970001")
                    Vnesi(p, "txtSerBr", "97001")
                    Datumi(p)
                    Prikazi(p, False)
                    Karta = VoPregled("Broj_Dok", "Vlez", "Izlez")
                    Prikazi(p, False)
                    Odjava = VoPregled("Sifra_Kup", "Kolic", "Iznos")
                End Sub)
        Finally
            Konfig("serbrdali", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_KarticaNaSerBr @Sifra_Art='970001', @SeriskiBr='97001'", Sql.Log())
        Assert.Equal({"9701 30 0", "9705 0 2"}, Karta)
        Assert.Equal({"009701 2.0000 200"}, Odjava)
    End Sub
    ''' <summary>
    ''' a-tekzal with Konfig SerBrDali D and "So ser br" ticked, unit 97 on 31 May 2029, Ekran: 970001's
    ''' stock under serial number 97001 (30 in, 2 out).
    ''' </summary>
    <Fact>
    Public Sub ZalihaPoSeriskiBroevi()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("serbrdali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-tekzal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Stikliraj(p, "chKarticki", True)
                    CType(SqlStandIn.Kontrola(p, "txtDatum"), DateTimePicker).Value = New Date(2029, 5, 31)
                    Prikazi(p, True)
                    Redovi = VoTabela("Sifra_Art", "SeriskiBr", "Vlez", "Izlez", "Zaliha")
                End Sub)
        Finally
            Konfig("serbrdali", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"970001 97001 30 2 28"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-promart with Konfig SerBrDali D and "So ser br" ticked, unit 97 in June 2029: the cards sold with a
    ''' serial number (invoice 9706's 97001), "Dupli ser br" the number sold twice (on 9705 too, in May),
    ''' "Bez ser br" the piece sold without one.
    ''' </summary>
    <Fact>
    Public Sub PrometNaKarticki()
        Dim Prodazba As String() = Nothing, Dupli As String() = Nothing, Bez As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("serbrdali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promart"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p, 6)
                    Stikliraj(p, "chKarticki", True)
                    Prikazi(p, False)
                    Prodazba = VoPregled("Broj_Dok", "SeriskiBr", "Kolic")
                    Stikliraj(p, "chDupliBr", True)
                    Prikazi(p, False)
                    Dupli = VoPregled("Broj_Dok", "SeriskiBr", "Pati")
                    Stikliraj(p, "chDupliBr", False)
                    Stikliraj(p, "chBezSerBr", True)
                    Prikazi(p, False)
                    Bez = VoPregled("Broj_Dok", "Sifra_Art", "Kolic")
                End Sub)
        Finally
            Konfig("serbrdali", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"9706 97001 1.0000"}, Prodazba)
        Assert.Equal({"9706 97001 2"}, Dupli)
        Assert.Equal({"9706 970001 1.0000"}, Bez)
    End Sub
    ''' <summary>
    ''' a-odjava with Konfig SerBrDali D and "So ser br" ticked, unit 97 in June 2029: the card sold under
    ''' serial number 97001 to 009701; with "Export txt" the same as the text file's lines.
    ''' </summary>
    <Fact>
    Public Sub OdjavaNaKarticki()
        Dim Odjava As String() = Nothing, Txt As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("serbrdali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-odjava"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Datumi(p, 6)
                    Stikliraj(p, "chKarticki", True)
                    Prikazi(p, False)
                    Odjava = VoPregled("Sifra_Kup", "SeriskiBr", "Broj_Dok", "Iznos")
                    Stikliraj(p, "chExportTxt", True)
                    Prikazi(p, False)
                    Txt = VoPregled("SeriskiBr", "Sifra_Art", "Sifra_Kup")
                End Sub)
        Finally
            Konfig("serbrdali", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"009701 97001 9706 100"}, Odjava)
        Assert.Equal({"97001 970001 009701"}, Txt)
    End Sub
    ''' <summary>
    ''' a-pec_rabnal with Konfig KojaFirma LANRAVAN and RN_SoPProces D: work order 97/9701 printed in that
    ''' firm's layout, its requisition's flour at the purchase price and, under it, its phase record.
    ''' </summary>
    <Fact>
    Public Sub RabotenNalogLanravanSoFazi()
        Dim Stavki As String() = Nothing, Fazi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("kojafirma", "LANRAVAN", "RN_SoPProces", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtBrNalog", "9701")
                    Prikazi(p, False)
                    Stavki = VoPregled("Sifra_Art", "Kolic", "NabIznos")
                    Prikazi(p, False)
                    Fazi = VoPregled("Ime_PFaza", "Sifra_Art", "Kolic", "LotBr")
                End Sub)
        Finally
            Konfig("kojafirma", Nothing, "RN_SoPProces", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_RabNalDok_Lanravan @Sifra_OERab=97, @Broj_RabN=9701", Sql.Log())
        Assert.Equal({"970011 5.0000 150"}, Stavki)
        Assert.Equal({"Mesenje 97 970012 20.0000 L97"}, Fazi)
    End Sub
    ''' <summary>
    ''' a-pec_rabnal with Konfig CijRabNal set (the work order on the firm's own form): order 97/9701's
    ''' requisition items and its header (client 009701, product 970012); with Konfig zemjod D as well, the
    ''' header with the labour booked on it and the labour's rows (3 hours at 200).
    ''' </summary>
    <Fact>
    Public Sub RabotenNalogNaSopstvenObrazec()
        Dim Stavki As String() = Nothing, Glava As String() = Nothing, Glava2 As String() = Nothing, Casovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("CijRabNal", "X")
        Try
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtBrNalog", "9701")
                    Prikazi(p, False)
                    Stavki = VoPregled("Sifra_Art", "Iznos_Stavka", "Iznos")
                    Prikazi(p, False)
                    Glava = VoPregled("Broj_RabN", "Sifra_Kup", "Sifra_Proiz")
                End Sub)
            Konfig("zemjod", "D")
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtBrNalog", "9701")
                    Prikazi(p, False)
                    Glava2 = VoPregled("Broj_RabN", "RabCasovi", "IznosRabota")
                    Prikazi(p, False)
                    Casovi = VoPregled("Operacija", "RabCasovi", "Iznos")
                End Sub)
        Finally
            Konfig("CijRabNal", Nothing, "zemjod", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"970011 150 150"}, Stavki)
        Assert.Equal({"9701 009701 970012"}, Glava)
        Assert.Equal({"9701 3 600"}, Glava2)
        Assert.Equal({"Mesenje 3.0000 600"}, Casovi)
    End Sub

    ''' <summary>
    ''' a-pec_rabnal "Nalog za proizvodstvo": work order 97/9701 printed with what it is to produce, 20
    ''' loaves 970012 at 12; with Konfig RN_SmenskiIzv D, "Smenski izv" for shift 1 of 4 June 2029 lists
    ''' its flour issued that shift.
    ''' </summary>
    <Fact>
    Public Sub NalogZaProizvodstvo()
        Dim Redovi As String() = Nothing, Smena As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("RN_SmenskiIzv", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtBrNalog", "9701")
                    Stikliraj(p, "optNalProizv", True)
                    Prikazi(p, False)
                    Redovi = VoPregled("Broj_RabN", "Sifra_Art", "Kolic", "Iznos")
                    Stikliraj(p, "optSmenskiIzv", True)
                    Vnesi(p, "txtSifSmena", "1")
                    CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2029, 6, 4)
                    Prikazi(p, False)
                    Smena = VoPregled("Ime_Smena", "Sifra_Art", "Kolic")
                End Sub)
        Finally
            Konfig("RN_SmenskiIzv", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"9701 970012 20.0000 240"}, Redovi)
        Assert.Equal({"Prva smena 970011 5.0000"}, Smena)
    End Sub
    ''' <summary>Invoice 97/10/9705's fiscal-print count (Dokr.Pec_Fisc) as the database holds it.</summary>
    Private Function PecFisc9705() As Integer
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            Using k As New SqlClient.SqlCommand("SELECT Pec_Fisc FROM Dokr WHERE Sifra_oe = 97 AND Sifra_dok = 10 AND Broj_dok = 9705", v)
                Return Convert.ToInt32(k.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' a-ispfakt "Otv fisc dok" for invoice 97/10/9705, printed once on the fiscal printer: the program gives
    ''' its one message and the document is marked not printed again.
    ''' </summary>
    <Fact>
    Public Sub OtvoriFiskalenDokument()
        Dim Pred As Integer = PecFisc9705()
        Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "97")
                Vnesi(p, "txtSifraDok", "10")
                Vnesi(p, "txtBrDok", "9705")
                CType(SqlStandIn.Kontrola(p, "cmdOtvFiscDok"), Button).PerformClick()
            End Sub)

        Assert.Equal(1, Pred)
        ' The program's one message (done).
        Assert.Single(Poraki)
        Assert.Equal(0, PecFisc9705())
    End Sub
    ''' <summary>
    ''' a-ispfakt with Konfig ItiDali D, "Packing list" for invoice 97/10/9705: its 2 pieces of 970001
    ''' with their net and gross weight.
    ''' </summary>
    <Fact>
    Public Sub PackingLista()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("itidali", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtSifraDok", "10")
                    Vnesi(p, "txtBrDok", "9705")
                    Stikliraj(p, "optPackListITI", True)
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Redovi = VoPregled("Sifra_Art", "Kolic", "Neto", "Bruto")
                End Sub)
        Finally
            Konfig("itidali", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"970001 2.0000 1 1.2"}, Redovi)
    End Sub
    ''' <summary>
    ''' a-cenovnik for the unit group G97 (unit 97): the price list with each article's stock summed over
    ''' the group's units.
    ''' </summary>
    <Fact>
    Public Sub CenovnikZaGrupaOrgEdinici()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-cenovnik"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "G97")
                Prikazi(p, False)
                Redovi = VoPregled("Sifra_Art", "Zaliha")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_Cenovnik_Gr_Orged ", Sql.Log())
        Assert.Equal({"970001 26", "970002 10", "970009 4", "970011 -5", "970012 19", "970020 -1"}, Redovi.Where(Function(r) r.StartsWith("97")).ToArray())
    End Sub
    ''' <summary>
    ''' a-ispfakt with Konfig MatDokSoSerBr D, invoice 97/10/9707 on the vehicle form: the truck's item
    ''' with its chassis number and registration.
    ''' </summary>
    <Fact>
    Public Sub FakturaZaVoziloSoSeriskiBroevi()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("MatDokSoSerBr", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "97")
                    Vnesi(p, "txtSifraDok", "10")
                    Vnesi(p, "txtBrDok", "9707")
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Redovi = VoPregled("Sifra_Art", "BrSasija", "Registracija")
                End Sub)
        Finally
            Konfig("MatDokSoSerBr", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_StavkiPoDok_Ser @Sifra_OE=97, @Sifra_Dok=10, @Broj_Dok=9707", Sql.Log())
        Assert.Equal({"970020 SAS-9707 SK-9707-AA"}, Redovi)
    End Sub

    ''' <summary>
    ''' a-vnes-dokr-stocar: livestock document 97/75/9708 loaded and confirmed with printing ("Potvrdi i
    ''' pecati"): the printed document is read from the stand-in without a fault and goes to the printer.
    ''' </summary>
    <Fact>
    Public Sub DokumentZaStocarstvoSePecati()
        Dim Pred As Integer = Neuspesni()
        Dim Pecateni As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        Sql.VoEkran(Of WTrgP.MaskDokrStocar)(Poraki, SqlStandIn.Meni("a-vnes-dokr-stocar"),
            Sub(m)
                Vnesi(m, "txtOrgEd", "97")
                Vnesi(m, "txtSifraDok", "75")
                Vnesi(m, "txtBrDok", "9708")
                CType(SqlStandIn.Kontrola(m, "cmdPotvPec"), Button).PerformClick()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pecateni + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_Zemi_Dok_Od_DokrStocar @Sifra_Oe=97, @Sifra_Dok=75, @Broj_Dok=9708", Sql.Log())
    End Sub

    ''' <summary>
    ''' a-pregl-cenpopodgr with Konfig PodelArtVoCenPoPodgr 1 (by client-type group), group G97 typed: its
    ''' 7 % and 2 % on the articles of division 97.
    ''' </summary>
    <Fact>
    Public Sub UsloviPoGrupaNaKupuvaci()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("PodelArtVoCenPoPodgr", "1")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-pregl-cenpopodgr"),
                Sub(p)
                    Vnesi(p, "txtTipKup", "G97")
                    Prikazi(p, False)
                    Redovi = VoPregled("TipKup", "Sifra_Podelba", "Ime_Podelba", "Uces", "Uces2")
                End Sub)
        Finally
            Konfig("PodelArtVoCenPoPodgr", Nothing)
        End Try

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PreglCenPoPodgr_TipKup @Drugo1=NULL, @TipKup='G97'", Sql.Log())
        Assert.Equal({"G97 97 Oznaka1 97 7.0000 2"}, Redovi)
    End Sub
End Class
