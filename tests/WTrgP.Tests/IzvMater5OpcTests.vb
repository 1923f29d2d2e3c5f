Imports System.IO
Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The prints and document views of the material area whose procedure the stand-in lacked:
''' each screen opened from its menu code, a Konfig column set first where the path needs it
''' (as a-konfigizm would, and set back), the fields typed and the button pressed; the rows read back
''' from the report window, or the print's calls from the stand-in's log. The rows come from
''' seed/99v-izv5.sql (unit 4, articles 404xxx).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMater5OpcTests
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

    ''' <summary>Clicks a button as a user does: the button takes the focus first.</summary>
    Private Shared Sub Pritisni(ByVal p As Form, ByVal Ime As String)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(p, Ime), Button)
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>The grid's rows ("Ekran"), empty rows left out: the given columns joined; the window is closed.</summary>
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

    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>
    ''' a-vozila, van 404001 typed and "confirm and print": one copy, the title dialog answered with
    ''' confirmation number P-4041; the statement of conformity shows the van with its chassis and that
    ''' number, which is kept for it.
    ''' </summary>
    <Fact>
    Public Sub VoziloIzjavaZaSoobraznost()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-vozila", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra_Art", "404001")
                Pritisni(m, "cmdPotvPec")
                Redovi = VoPregled("Sifra_Art", "BrSasija", "PotvrdaBr")
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.Izbor Then
                    f.DialogResult = DialogResult.Yes
                ElseIf TypeOf f Is WTrgP.NorrelorNaslovIzv Then
                    SqlStandIn.Kontrola(f, "txtPotvrda").Text = "P-4041"
                ElseIf TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                Else
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PecatiIzjava @Sifra_Art='404001'", Sql.Log())
        Assert.Equal({"404001 SAS404001 P-4041"}, Redovi)
    End Sub

    ''' <summary>
    ''' a-pec_rabnal with Konfig daliboivel D: work order 4/401 as "Nalog za proizvodstvo" lists its shirts
    ''' by size (4 and 6 at 400); "Potrebni surovini" with unit 4's stock: 15 m of blue cloth (20 in
    ''' stock) and 60 white buttons (none).
    ''' </summary>
    <Fact>
    Public Sub RabotenNalogPoBoiIVelicini()
        Dim Nalog As String() = Nothing, Surovini As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("daliboivel", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "4")
                    Vnesi(p, "txtBrNalog", "401")
                    Stikliraj(p, "optNalProizv", True)
                    Stikliraj(p, "btnPreview", True)
                    Pritisni(p, "cmdPrikazi")
                    Nalog = VoPregled("Sifra_Art", "Sifra_Boja", "Sifra_Velic", "Kolic", "Iznos")
                    Stikliraj(p, "optPotrebniSur", True)
                    Vnesi(p, "txtOrgEd2", "4")
                    Pritisni(p, "cmdPrikazi")
                    Surovini = VoPregled("Sifra_Art", "Sifra_Boja", "Kolic", "Zaliha")
                End Sub)
        Finally
            Konfig("daliboivel", Nothing)
        End Try
        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_RabNalDok_Od_StaRabNalBV @Sifra_OERab=4, @Broj_RabN=401", Sql.Log())
        Assert.Equal({"404010 404 4041 4.0000 1600", "404010 404 4042 6.0000 2400"}, Nalog)
        Assert.Equal({"404011 404 15 20", "404012 405 60 0"}, Surovini.Select(Function(r) r.Replace(".0000", "").Replace(".0", "")).ToArray())
    End Sub
    ''' <summary>
    ''' a-zprerab with Konfig rabnal_gen_zap D (its own store of processing records): general work order 4/401
    ''' picked, unit 4's record made of 15 m of cloth 404011 into 10 shirts 404010 is confirmed with
    ''' "confirm and print" (one copy): the record's print goes to the printer with its consumption,
    ''' its production, their lots and the rows without semi-products.
    ''' </summary>
    <Fact>
    Public Sub ZapisnikZaPreraborkaSePecati()
        Dim Broj As String = ""
        Dim Pred As Integer = Neuspesni()
        Dim Pecateni As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        Konfig("rabnal_gen_zap", "D")
        WTrgP.TekParam.RabNalGenZap = True
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zprerab", "", "", "", Nothing, Nothing)
                    Dim Do_ As Date = Now.AddSeconds(10)
                    Do While SqlStandIn.Kontrola(m, "lbltxtBrojRabNal").Text.Trim() = "" AndAlso Now < Do_
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                    Loop
                    Vnesi(m, "txtSifOETros", "4")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Broj = Pole.Text
                    m.SelectNextControl(Pole, True, True, True, True)
                    Vnesi(m, "txtSifOEProiz", "4")
                    VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"404011", "15"})
                    VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"404010", "10"})
                    Pritisni(m, "cmdPotvPec")
                    m.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.Izbor Then
                        f.DialogResult = DialogResult.Yes
                    ElseIf TypeOf f Is WTrgP.MsgKraj Then
                        CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                    ElseIf TypeOf f Is WTrgP.frmSelektRabNalGen Then
                        Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                        Dim Red As Integer = Enumerable.Range(1, l.BrojNaRedici).First(Function(r) l.Pole("Sifra_OERab", r).Trim() = "4" AndAlso l.Pole("Broj_RabN", r).Trim() = "401")
                        l.OdiNaRedicaKolona(Red, "Sifra_OERab")
                        Application.DoEvents()
                        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.ActiveControl, New Object() {New KeyEventArgs(Keys.Enter)})
                        Application.DoEvents()
                    Else
                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                    End If
                End Sub)
        Finally
            Konfig("rabnal_gen_zap", Nothing)
            WTrgP.TekParam.RabNalGenZap = False
        End Try
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_RabNalDok_Zap @Sifra_OERab=4, @Broj_RabN=" & Broj & ", @Tip_RabStav='T'", Log)
        Assert.Contains("EXEC sp_RabNalDok_LotBroevi_Zap @Sifra_OERab=4, @Broj_RabN=" & Broj & ", @Tip_RabStav='P'", Log)
        Assert.Contains("EXEC sp_RabNalDokBezPolupr_Zap @Sifra_OERab=4, @Broj_RabN=" & Broj, Log)
        Assert.Equal(Pecateni + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
        ' The print's first read found the record's consumption document (type 191, saved just before)
        ' and took its type's layout.
        Dim Linii As String() = Log.Split({vbLf}, StringSplitOptions.None)
        Dim Prva As Integer = Array.FindIndex(Linii, Function(l) l.EndsWith("EXEC sp_RabNalDok_Zap @Sifra_OERab=4, @Broj_RabN=" & Broj & ", @Tip_RabStav='T'"))
        Assert.Contains("EXEC sp_PodigniMatic @Sifra=191, @Tabela='TipDok'", Linii(Prva + 1))
    End Sub

    ''' <summary>
    ''' a-analvoz with Konfig MatDokSoSerBr D, on the grid: the row of van 404001 (sold on invoice 4/10/401
    ''' under chassis SAS404001), "the statement of conformity" chosen and confirmation P-4042 typed: the
    ''' statement by serial number shows the van with that chassis and number.
    ''' </summary>
    <Fact>
    Public Sub VoziloIzjavaPoSeriskiBroj()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("MatDokSoSerBr", "D")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-analvoz", "", "", "", Nothing, Nothing)
                    Vnesi(p, "txtOrgEd", "4")
                    Stikliraj(p, "chSite", False)
                    CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2029, 6, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2029, 6, 30)
                    Stikliraj(p, "btnEkran", True)
                    Pritisni(p, "cmdPrikazi")
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Tabela As DataTable = CType(GetType(WTrgP.IzvPreglOpst).GetProperty("gTabelata", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Izv, Nothing), DataTable)
                    Dim Red As Integer = Tabela.Rows.IndexOf(Tabela.Select("Sifra_Art = '404001'").Single())
                    GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Izv, New Object() {Red, "Sifra_Art"})
                    Application.DoEvents()
                    Redovi = VoPregled("Sifra_Art", "KontrSer", "PotvrdaBr")
                    Izv.Close()
                    p.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.IzborOpstChk Then
                        For Each c As WTrgP.OpstCheckBox In f.Controls.OfType(Of WTrgP.OpstCheckBox)()
                            c.Checked = (c.KojPoRed = 0)
                        Next
                        f.DialogResult = DialogResult.Yes
                    ElseIf TypeOf f Is WTrgP.NorrelorNaslovIzv Then
                        SqlStandIn.Kontrola(f, "txtPotvrda").Text = "P-4042"
                    Else
                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                    End If
                End Sub)
        Finally
            Konfig("MatDokSoSerBr", Nothing)
        End Try
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PecatiIzjava_Ser @Sifra_Art='404001', @KontrSer='SAS404001'", Sql.Log())
        Assert.Equal({"404001 SAS404001 P-4042"}, Redovi)
    End Sub

    ''' <summary>
    ''' a-magstavr, a new receipt (20) of unit 4 from client 000401: cloth 404011, 5 m in lot L4, typed with
    ''' "identifikaciona kartica" ticked; F5 prints the item's identification card at once to the printer,
    ''' with the article's name and the client's.
    ''' </summary>
    <Fact>
    Public Sub IdentifikacionaKarticaOdPriemnica()
        Dim Pred As Integer = Neuspesni()
        Dim Pecateni As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-magstavr", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOETros", "4")
                Vnesi(m, "txtSifDok", "20")
                SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                Application.DoEvents()
                Vnesi(m, "txtSifra_kup", "000401")
                Stikliraj(m, "chIdentifKart", True)
                VnesiRed(m, "lstStavki", 1, {"sifart", "kolic", "lot"}, {"txtSifArt", "txtKolic", "txtLot"}, {"404011", "5", "L4"})
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                l.OdiNaRedicaKolona(1, "kolic")
                Application.DoEvents()
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(m, New Object() {New KeyEventArgs(Keys.F5)})
                Application.DoEvents()
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                Else
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_KontrolenList_Priem_Odma @SpecOzn=", Sql.Log())
        Dim Povik As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Last(Function(l) l.Contains("EXEC sp_KontrolenList_Priem_Odma"))
        Assert.Contains("@Sifra_Oe='4', @Lot='L4', @ImeArt='Platno 4', @Isporacatel='Kupuvac 4', @Kolic=5", Povik)
        Assert.Contains("@SifArt='404011'", Povik)
        Assert.Equal(Pecateni + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
    End Sub

    ''' <summary>
    ''' a-ispfakt with Konfig KojaFirma GradSnez: invoice 4/10/401 of 10 June 2029 printed as a requisition
    ''' ("Trebuvanje", Preview): the form carries the number of older and younger children unit 4 cared
    ''' for on that date (12 and 8, counted from 1 June).
    ''' </summary>
    <Fact>
    Public Sub TrebuvanjeSoBrojDecaPoVozrast()
        Dim Zaglavie As String = ""
        Dim Pred As Integer = Neuspesni()
        Konfig("kojafirma", "GradSnez")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "4")
                    Vnesi(p, "txtSifraDok", "10")
                    Vnesi(p, "txtBrDok", "401")
                    Stikliraj(p, "optTreb", True)
                    Stikliraj(p, "btnPreview", True)
                    Pritisni(p, "cmdPrikazi")
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
                    Zaglavie = String.Join(vbLf, Pregled.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                    Izv.Close()
                End Sub)
        Finally
            Konfig("kojafirma", Nothing)
        End Try
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_DajBrojDecaPoVozrast @Sifra_Oe='4', @Datum=", Sql.Log())
        Assert.Contains("Pogolemi = 12", Zaglavie)
        Assert.Contains("Pomali = 8", Zaglavie)
    End Sub

    ''' <summary>
    ''' a-matdok with Konfig VnesKlientVoDokOdOE 4 (client fields for unit 4): a new invoice (10) of unit 4,
    ''' loyalty client 000401 typed: the screen shows the client's balance of points, the 100 collected less
    ''' the 30 given on invoice 4/10/402.
    ''' </summary>
    <Fact>
    Public Sub KlientSoSaldoNaPoeniVoDokument()
        Dim Saldo As String = ""
        Dim Pred As Integer = Neuspesni()
        Konfig("VnesKlientVoDokOdOE", "4")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-matdok", "", "", "", Nothing, Nothing)
                    Vnesi(e, "txtSifra_oe", "4")
                    Vnesi(e, "txtSifra_dok", "10")
                    SqlStandIn.Kontrola(e, "txtBroj_dok").Focus()
                    Application.DoEvents()
                    Vnesi(e, "txtSifKlient", "000401")
                    Application.DoEvents()
                    Saldo = SqlStandIn.Kontrola(e, "lbltxtSaldo").Text
                    Pritisni(e, "cmdPonisti")
                    e.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.MsgKraj Then
                        CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                    Else
                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                    End If
                End Sub)
        Finally
            Konfig("VnesKlientVoDokOdOE", Nothing)
        End Try
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PreglDokKlient_Sumarno @Sifra_Oe='4', @Datum_Dok_Do=", Sql.Log())
        Assert.Equal("70", Saldo)
    End Sub

    '''<summary>Types one grid row cell by cell as a user does, then moves back to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub
End Class
