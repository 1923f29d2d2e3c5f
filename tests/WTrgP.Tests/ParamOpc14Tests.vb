Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param14.sql's (unit 31, unit group GR31).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc14Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Prasanja As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field (or picks the date) and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Application.DoEvents()
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks (or clears) a check box or chooses a radio button.</summary>
    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Da As Boolean = True)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Chooses Ekran (E) or Preview (P), presses Prikazi and reads what opened: the given columns of
    ''' each row joined by blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal Kade As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, If(Kade = "E", "btnEkran", "btnPreview"))
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Application.DoEvents()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Redovi As IEnumerable(Of Func(Of String, Object))
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().SingleOrDefault()
        If Viewer IsNot Nothing Then
            Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) New Func(Of String, Object)(Function(k) r.Cells(k).Value)).ToList()
        Else
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Select(Function(r) New Func(Of String, Object)(Function(k) r(k))).ToList()
        End If
        Dim Rezultat As String() = Redovi.Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).
            Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    Private Sub Izvrsi(ByVal Naredba As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Naredba, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-sumpregl_podok for unit 31 on 10.3.2031: invoice 31/10/3101 and, with the financial documents
    ' ticked (as the screen opens), unit 31's financial invoice of type 801 beside it; unticked, only
    ' the material one.
    <Fact>
    Public Sub SumarenPoTipDokSoFinansiskiDokumenti()
        Dim SoFin As String() = Nothing, BezFin As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSumPrTipDok)(Poraki, SqlStandIn.Meni("a-sumpregl_podok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "31")
                Vnesi(p, "txtOd", "2031-03-10")
                Vnesi(p, "txtDo", "2031-03-10")
                SoFin = Prikazi(p, "E", "Sifra_Dok", "BrojDok", "IznosSoDanok")
                Izberi(p, "chFDok", False)
                BezFin = Prikazi(p, "E", "Sifra_Dok", "BrojDok", "IznosSoDanok")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 1 1180", "801 1 1180"}, SoFin)
        Assert.Equal({"10 1 1180"}, BezFin)
    End Sub

    ' a-detalruti for salesman 31 on 10.3.2031: both shops of client 003101 on his route count as
    ' visited by the invoice; with "different points of sale" ticked only shop 1, the invoice's.
    <Fact>
    Public Sub DetalenPregledNaRutitePoProdazniMesta()
        Dim Zaedno As String() = Nothing, Razlicni As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-detalruti"),
            Sub(p)
                Vnesi(p, "txtSifra_Pat", "31")
                Vnesi(p, "txtDatOd", "2031-03-10")
                Vnesi(p, "txtDatDo", "2031-03-10")
                Zaedno = Prikazi(p, "P", "Rbr", "Sifra_Kup", "Poseten", "Iznos")
                Izberi(p, "ChRazlProdMest")
                Razlicni = Prikazi(p, "P", "Rbr", "Sifra_Kup", "Poseten", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 003101 D 1180", "2 003101 D 1180"}, Zaedno)
        Assert.Equal({"1 003101 D 1180", "2 003101 N 0"}, Razlicni)
    End Sub

    ' a-pregl_per_fitab comparing two periods (Konfig KojaFirma ELLEBEX), table 31 for March beside
    ' February 2031 and the unit group GR31: unit 31's 500 on 7631, not unit 1's 300.
    <Fact>
    Public Sub SporedbaNaDvaPeriodaZaGrupaNaOrgEd()
        Dim Grupa As String() = Nothing
        Izvrsi("UPDATE Konfig SET KojaFirma = 'ELLEBEX'")
        Try
            Sql.VoEkran(Of WTrgP.PodgFiTabela)(Poraki, SqlStandIn.Meni("a-pregl_per_fitab"),
                Sub(p)
                    Vnesi(p, "txtFiTabela", "31")
                    Vnesi(p, "txtGOrgEd", "GR31")
                    Vnesi(p, "txtOd", "2031-03-01") : Vnesi(p, "txtDo", "2031-03-31")
                    Vnesi(p, "txtOd2", "2031-02-01") : Vnesi(p, "txtDo2", "2031-02-28")
                    Izberi(p, "optDvaPer")
                    Grupa = Prikazi(p, "E", "RbrFi", "Opis", "Iznos", "Iznos2", "Razlika")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET KojaFirma = ''")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"1 Prihodi 31 500 0 -500"}, Grupa)
    End Sub

    ' a-profak with Konfig PodigPodrStaNar A (read as the order screen opens): pro-forma 31/10/3101
    ' opens with its items by the article's name, barley (Arpa 31) before wheat (Zito 31).
    <Fact>
    Public Sub NarackaSoStavkiPoImeNaArtikal()
        Dim Stavki As String = ""
        Izvrsi("UPDATE Konfig SET PodigPodrStaNar = 'A'")
        Try
            VoMaska(Of WTrgP.MaskNar)("a-profak",
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtSifra_oe").Focus()
                    For Each Vrednost As String In {"31", "10", "3101"}
                        Aktivna(e).Text = Vrednost
                        e.SelectNextControl(Aktivna(e), True, True, True, True)
                        Application.DoEvents()
                    Next
                    Dim Nar As Object = e.GetType().GetProperty("MojNar", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(e)
                    Stavki = String.Join(",", If(CType(Nar, WTrgP.BazaNaracki).Stavki, {}).Select(Function(s) s.STSifra_Art & "x" & s.STKolic.ToString("0")))
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PodigPodrStaNar = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Prodolzi izm"}, Prasanja)
        Assert.Equal("031002x6,031001x4", Stavki)
    End Sub

    ' a-ispfakt with Konfig DajTezAmb D: invoice 31/10/3102 on the screen carries the weight of its
    ' packaging, 4 crates 031009 of 2.5 kg (the report's parameter Tezina).
    <Fact>
    Public Sub FakturaSoTezinaNaAmbalazata()
        Dim Zaglavie As String = ""
        Izvrsi("UPDATE Konfig SET DajTezAmb = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgFraKalk)(Poraki, SqlStandIn.Meni("a-ispfakt"),
                Sub(p)
                    SqlStandIn.Kontrola(p, "txtOrgEd").Focus()
                    For Each Vrednost As String In {"31", "10", "3102"}
                        Aktivna(p).Text = Vrednost
                        p.SelectNextControl(Aktivna(p), True, True, True, True)
                        Application.DoEvents()
                    Next
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Application.DoEvents()
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    Zaglavie = String.Join(vbLf, Viewer.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                    Izv.Close()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET DajTezAmb = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Matches("(?m)^\s*Tezina = 10(\.0+)?\s*$", Zaglavie)
    End Sub

    ''' <summary>
    ''' Opens the menu code's screen in the program's main window and runs Akcija on it; the program's
    ''' questions (MsgKraj) are answered Da and go to Prasanja, other windows to Poraki.
    ''' </summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            If TypeOf f Is WTrgP.MsgKraj Then
                                Prasanja.Add(CObj(f).Poraka)
                                CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                            Else
                                Poraki.Add(f.GetType().Name & ": " & SqlStandIn.TekstNaPoraka(f))
                                f.Close()
                            End If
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
            End Sub))
    End Sub

    ''' <summary>The field that has the focus (inside the screen's containers).</summary>
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function
End Class
