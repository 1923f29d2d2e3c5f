Imports System.Globalization
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Invoices posted, planned prices stored with tax, a-pec_treb_GR's price choice and the
''' price change saved last. Units 87 and 23 are the seed's; unit 642 (group G642) is
''' seed/99zz-ceni.sql's.
''' </summary>
<Collection("WTrgP")>
Public Class FakturiCeniTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Opens the menu code's screen and runs Akcija on it; the program's questions are answered "Da", its messages written down.</summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T), Optional ByVal Pred As Action = Nothing)
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = Nothing
                            Try
                                Da = TryCast(SqlStandIn.Kontrola(f, "KopceDA"), Button)
                            Catch ex As NullReferenceException
                            End Try
                            Poraki.Add(String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text).Where(Function(x) x <> "")))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    If Pred IsNot Nothing Then Pred()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList().ForEach(Sub(f) f.Close())
                        Application.DoEvents()
                    End Try
                End Using
            End Sub))
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String)
        Dim k As Control = SqlStandIn.Kontrola(Ekran, Pole)
        k.Focus()
        Application.DoEvents()
        k.Text = Tekst
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Types a date into a date field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Pole As String, ByVal D As Date)
        Dim k = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        k.Focus()
        Application.DoEvents()
        k.Value = D
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        Dim b As Button = CType(SqlStandIn.Kontrola(Ekran, Kopce), Button)
        b.Focus()
        Application.DoEvents()
        b.PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    ''' <summary>A value as the grid holds it: numbers in full (round-trip), so an unrounded price shows.</summary>
    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Double Then Return CDbl(Vrednost).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf Vrednost Is Decimal Then Return CDbl(CDec(Vrednost)).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>Chooses Ekran, presses Prikazi and reads the grid: the given columns of each row joined by blanks; closes it.</summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnEkran")
        Klikni(Forma, "cmdPrikazi")
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().LastOrDefault()
        If Izv Is Nothing Then Return {}
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rez As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    ''' <summary>
    ''' a-matdok: unit 87's invoice 87/10/3 reopened and saved as it is; then a-azurdok posts unit
    ''' 87's invoices 10/1 to 10/3 of 2025-2027 on the type's account.
    ''' </summary>
    <Fact>
    Public Sub FakturiteSeAzuriraatIOstanuvaatZaIzmena()
        VoMaska(Of WTrgP.MaskDokr)("a-matdok",
            Sub(e)
                For Each p As String() In {({"txtSifra_oe", "87"}), ({"txtSifra_dok", "10"}), ({"txtBroj_dok", "3"})}
                    Vnesi(e, p(0), p(1))
                Next
                Klikni(e, "cmdPotv")
            End Sub)
        Dim Zacuvani As Boolean = Sql.Log().Contains("EXEC SP_IzmeniDokr @Sifra_oe=87, @Sifra_dok=10, @Broj_Dok=3,")
        Dim Tekst As String = Nothing
        VoMaska(Of WTrgP.obrKniz)("a-azurdok",
            Sub(e)
                Vnesi(e, "txtOrgEd", "87")
                Vnesi(e, "txtSifDok", "10")
                Vnesi(e, "txtBrDokOd", "1")
                Vnesi(e, "txtBrDokDo", "3")
                For Each p In {({"txtDatOd", New Date(2025, 1, 1)}), ({"txtDatDo", New Date(2027, 12, 31)})}
                    Dim Pole = CType(SqlStandIn.Kontrola(e, CStr(p(0))), DateTimePicker)
                    Pole.Focus()
                    Pole.Value = CDate(p(1))
                    e.SelectNextControl(Pole, True, True, True, True)
                Next
                Klikni(e, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
            End Sub)
        Assert.True(Zacuvani, String.Join(" | ", Poraki))
        Assert.True(Tekst.StartsWith("A`urirano"), Tekst & " | " & String.Join(" | ", Poraki))
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand("SELECT COUNT(*) FROM Dokr WHERE Sifra_oe = 87 AND Sifra_dok = 10 AND Broj_nal > 0", v)
            v.Open()
            Assert.Equal(3, Convert.ToInt32(k.ExecuteScalar()))
        End Using
    End Sub

    ''' <summary>
    ''' a-preg_sost_GR, cake 642001's recipe R64 at the planned prices of unit 642's group: the
    ''' cream's 63 stored with tax is 60 without it, the box's 20 stored without is 23.6 with it.
    ''' The recipe is of 1.12.2026; the period starts on 1.1 of this year unless typed.
    ''' </summary>
    <Fact>
    Public Sub RecepturaPoPlanskaCenaSoIBezDanok()
        Dim Bez As String() = Nothing, So As String() = Nothing
        VoMaska(Of WTrgP.PodgSostavGR)("a-preg_sost_GR",
            Sub(p)
                Vnesi(p, "txtArt", "642001")
                Datum(p, "txtOd", New Date(2026, 1, 1))
                Vnesi(p, "txtKontrSer", "R64")
                Vnesi(p, "txtSifOE", "642")
                Izberi(p, "optPlanska")
                Izberi(p, "chSoDanok", False)
                Bez = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
                Izberi(p, "chSoDanok")
                So = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"642002 60 120", "642003 20 20"}, Bez)
        Assert.Equal({"642002 63 126", "642003 23.6 23.6"}, So)
    End Sub

    ''' <summary>
    ''' a-pec_treb_GR, plan G642/1/64 (10 cakes: 20 kg of cream, 10 boxes) priced for unit 642
    ''' without tax: the last purchase price (cream 44), the average one (42) and the planned one
    ''' (63 stored with tax: 60).
    ''' </summary>
    <Fact>
    Public Sub TrebovanjePoPoslednaProsecnaIPlanskaCena()
        Dim Ceni As New List(Of String)
        VoMaska(Of WTrgP.PodgRandGR)("a-pec_treb_GR",
            Sub(p)
                Vnesi(p, "txtGOrgEd", "G642")
                Vnesi(p, "txtTipNar", "1")
                Vnesi(p, "txtBrPlan", "64")
                Izberi(p, "optPoslNab")
                Vnesi(p, "txtSifOE", "642")
                Izberi(p, "chSoDanok", False)
                For Each Izbor As String In {"optPoslNab", "optProsNab", "optPlanska"}
                    Izberi(p, Izbor)
                    Ceni.Add(String.Join(", ", Ekran(p, "Sifra_Art", "Kolic", "Cena", "Iznos")))
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"642002 20 44 880, 642003 10 10 100", "642002 20 42 840, 642003 10 10 100", "642002 20 60 1200, 642003 10 20 200"}, Ceni)
    End Sub

    ''' <summary>
    ''' a-promcen on unit 23's workstation: flour 001001 (changed to 60 in the seed's change of
    ''' 12.6.2031) to 58 today; unit 23's a-tekzal (all articles) then gives 58.
    ''' </summary>
    <Fact>
    Public Sub PromenataZacuvanaPoslednaJeTekovnataCena()
        Dim Moja As String = WTrgP.Zemi.MojaOrgEd
        Try
            VoMaska(Of WTrgP.ObrPromCena)("a-promcen",
                Sub(e)
                    Izberi(e, "chKasa", False)
                    Izberi(e, "chKasaAPT5", False)
                    Vnesi(e, "txtSifArt", "001001")
                    Vnesi(e, "txtNovaCena", "58")
                    Klikni(e, "cmdObrabotka")
                End Sub,
                Sub() WTrgP.Zemi.MojaOrgEd = "23")
        Finally
            WTrgP.Zemi.MojaOrgEd = Moja
        End Try
        Dim Cena As String = Nothing
        VoMaska(Of WTrgP.PodgZalPoOE)("a-tekzal",
            Sub(p)
                Vnesi(p, "txtOrgEd", "23")
                Vnesi(p, "txtArtOd", "001001")
                Vnesi(p, "txtArtDo", "001001")
                Izberi(p, "optSite")
                Izberi(p, "chSiteArt")
                Izberi(p, "btnPreview")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Cena = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Where(Function(r) CStr(r.Cells("Sifra_Art").Value) = "001001").
                    Select(Function(r) Val(Convert.ToString(r.Cells("Cena").Value, CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture)).Single()
            End Sub)
        Assert.Contains("EXEC sp_902 @Sifra_oe=23, @Sifra_art='001001', @KrCena=58", Sql.Log())
        Assert.Equal("58", Cena)
    End Sub

End Class
