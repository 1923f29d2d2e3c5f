Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' On seed 99zz-podel.sql, unit 14: a-podelnar's save, a warehouse location's stock after an
''' issue, a-kartart's opening balance in the grid.
''' </summary>
<Collection("WTrgP")>
Public Class PodelNarTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Leave and Validated handlers take it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ''' <summary>Clicks a grid's cell and types the values into it and the cells Enter moves on to.</summary>
    Private Shared Sub VoMreza(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Kolona As String, ParamArray Vrednosti() As String)
        CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd).OdiNaRedicaKolona(Red, Kolona, True)
        Application.DoEvents()
        For Each v As String In Vrednosti
            Aktivna(Ekran).Text = v
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Aktivna(Ekran), New Object() {New KeyEventArgs(Keys.Enter)})
            Application.DoEvents()
        Next
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>A dialog's button by its name, Nothing when it has none.</summary>
    Private Shared Function Kopce(ByVal Ekran As Form, ByVal Ime As String) As Button
        Try
            Return TryCast(SqlStandIn.Kontrola(Ekran, Ime), Button)
        Catch ex As NullReferenceException
            Return Nothing
        End Try
    End Function

    ''' <summary>The rows a query gives, each as its columns joined by blanks.</summary>
    Private Function Procitaj(ByVal Tekst As String) As String()
        Dim Redovi As New List(Of String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Using r = k.ExecuteReader()
                While r.Read()
                    Redovi.Add(String.Join(" ", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i)))))
                End While
            End Using
        End Using
        Return Redovi.ToArray()
    End Function

    ' a-podelnar, the approved order 14/55/1 (5 kg of flour, 2 l of juice) split into 3 flour and 2
    ' juice, and 2 flour, F8: two new orders of the type's split type (55, as type 55 names none),
    ' tied to 14/55/1 and keeping its delivery date; the new orders open again.
    <Fact>
    Public Sub PodelbaNaNarackaSeZacuvuva()
        Dim Poruka As String = "", Povtorno As String = ""
        Sql.VoEkran(Of WTrgP.ObrPodelNar)(Poraki, SqlStandIn.Meni("a-podelnar"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "14") : Vnesi(e, "txtSifNar", "55") : Vnesi(e, "txtBroj_Nar", "1")
                VoMreza(e, "lstStavki", 1, "Kolic1", "3", "2")
                VoMreza(e, "lstStavki", 2, "Kolic1", "2")
                VoMreza(e, "lstStavki", 3, "Kolic1")
                Klikni(e, "cmdObrabotka")
                Poruka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Vnesi(e, "txtOrgEd", "14") : Vnesi(e, "txtSifNar", "55") : Vnesi(e, "txtBroj_Nar", "2")
                Povtorno = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        Assert.Contains("Vnesena nova nara~ka 14-55/2", Poruka)
        Assert.Contains("Vnesena nova nara~ka 14-55/3", Poruka)
        Assert.DoesNotContain("Ne e vneseno", Poruka)
        Assert.Equal({"2 001001 3", "2 002001 2", "3 001001 2"},
                     Procitaj("SELECT n.Broj_nar, s.Sifra_Art, CAST(s.Kolic AS INTEGER) FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID " &
                              "WHERE n.Sifra_oe = 14 AND n.Sifra_nar = 55 AND n.Broj_nar > 1 ORDER BY n.Broj_nar, s.RBr"))
        Assert.Equal({"1 55 2 P 2026-12-20", "1 55 3 P 2026-12-20"},
                     Procitaj("SELECT o.Broj_nar, n.Sifra_nar, n.Broj_nar, p.TipPodNar, date(n.Dat_Isporaka) FROM NarPodnar p JOIN Naracki o ON o.NarID = p.NarID_Orig " &
                              "JOIN Naracki n ON n.NarID = p.NarID_PodNar WHERE o.Sifra_oe = 14 ORDER BY n.Broj_nar"))
        Assert.DoesNotContain("ne postoi", Povtorno)
        Assert.Equal("", String.Join("|", Poraki))
    End Sub

    ' a-podelnar, an approved order of unit 14 (14/55/9) held for splitting by another screen
    ' (NarVoPodelba): the program says so and does not take the order.
    <Fact>
    Public Sub NarackaVoPodelbaNaDrugEkranNeSeZema()
        Izvrsi("INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, " &
               "Uces, Kasa, Rok, SiteTros, Prevoz, Osiguruv, Carina, Spedicija, Dat_Isporaka) VALUES (14, 55, 9, '000001', '2026-12-10', '2026-12-20', 'O', 0, 'D', 'D', 1, 0, 0, 0, 0, 0, 0, 0, 0, '2026-12-20')")
        Izvrsi("INSERT INTO NarVoPodelba (NarID, Sifra_Oper, Vreme) SELECT NarID, 'drug', datetime('now') FROM Naracki WHERE Sifra_oe = 14 AND Sifra_nar = 55 AND Broj_nar = 9")
        Dim Kazani As New List(Of String)
        Try
            Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
                Sub()
                    Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-podelnar", "", "", "", Nothing, Nothing)
                    Vnesi(e, "txtOrgEd", "14") : Vnesi(e, "txtSifNar", "55") : Vnesi(e, "txtBroj_Nar", "9")
                    e.Close()
                End Sub, Sub(p) Kazani.Add(CStr(CType(p, Object).Poraka).Trim()))
        Finally
            Izvrsi("DELETE FROM NarVoPodelba WHERE NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = 14 AND Sifra_nar = 55 AND Broj_nar = 9)")
            Izvrsi("DELETE FROM Naracki WHERE Sifra_oe = 14 AND Sifra_nar = 55 AND Broj_nar = 9")
        End Try
        Assert.Contains("Nar set podel ne", String.Join("|", Kazani))
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-magstavr with Konfig poc_dat_whm10 and whm D, unit 14: after the receipt of 5 of 140001, lot
    ' L14-1, into A-01 and the issue of 4 from there, a new issue of 140001 offers in its lot list
    ' (opened on leaving the quantity) L14-1 at A-01 with the 1 left; closing the screen is
    ' confirmed.
    <Fact>
    Public Sub IzlezotJaNamaluvaZalihataNaLokacijata()
        Dim Lotovi As String() = Nothing
        Izvrsi("UPDATE Konfig SET poc_dat_whm10 = '2020-01-01', whm = 'D'")
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    Using Odgovor As New Timer With {.Interval = 100}
                        AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild).ToList().ForEach(
                            Sub(f)
                                If TypeOf f Is WTrgP.frmSelektWHMLot Then
                                    Dim l = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                                    If Lotovi Is Nothing Then Lotovi = Enumerable.Range(1, l.Items.Count).
                                        Select(Function(r) l.Pole("LotBr", r).Trim() & " " & l.Pole("Lokacija", r).Trim() & " " & l.Pole("Zaliha", r).Trim()).
                                        Where(Function(r) r.Trim() <> "").ToArray()
                                    f.Close()
                                    Return
                                End If
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                Dim Odg As Button = Kopce(f, "KopceDA")
                                If Odg IsNot Nothing Then Odg.PerformClick() Else f.Close()
                            End Sub)
                        Odgovor.Start()
                        SqlStandIn.Meni("a-magstavr")()
                        Application.DoEvents()
                        Dim e As Form = g.MdiChildren.OfType(Of WTrgP.MaskMagStavr)().Single()
                        Vnesi(e, "txtSifOETros", "14") : Vnesi(e, "txtSifDok", "10")
                        SqlStandIn.Kontrola(e, "txtBrDok").Focus()
                        Application.DoEvents()
                        Vnesi(e, "txtSifra_kup", "000001")
                        VoMreza(e, "lstStavki", 1, "sifart", "140001")
                        VoMreza(e, "lstStavki", 1, "kolic", "1")
                        e.Close()
                        Application.DoEvents()
                    End Using
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET poc_dat_whm10 = NULL, whm = NULL")
        End Try
        Assert.Equal({"L14-1 A-01 1"}, Lotovi)
    End Sub

    ' a-kartart, 140001 in unit 14 from 15.11 to 16.12.2026 on Ekran: the grid opens with the opening
    ' balance (100 in, valued as the screen asks: 5775 at the sales price with tax) above the two
    ' items (50 in at 40, 30 out at 55), and its totals include it.
    <Fact>
    Public Sub KarticaNaEkranSoPocetnaSostojba()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtArt", "140001") : Vnesi(p, "txtOrgEd", "14")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 15)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 16)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Not IsDBNull(r("cKolicV"))).Select(Function(r) String.Join(" ", {"cKolicV", "cKolicI", "cVrednV", "cVrednI"}.Select(Function(k) If(IsDBNull(r(k)), "", CDec(r(k)).ToString("0.##"))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"100 0 5775 0", "50 0 2000 0", "0 30 0 1650", "150 30 7775 1650"}, Redovi)
    End Sub
End Class
