Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param7.sql's (unit 23, unit group GR23).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc7Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Sets a date field and moves on.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The review grid the screen opened, its rows as the given columns joined by "|" (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "").Replace(".00", "")))).Where(Function(r) Not r.StartsWith("|")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ' a-kreditskaladatum with unit group GR23: only unit 23's loan 23/1 (its instalment 45 days late
    ' on 15.2.2027), not unit 1's loans.
    <Fact>
    Public Sub KreditiPoSkalaZaGrupaNaOrgEd()
        Dim Skala As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKreditSkalaDatum)(Poraki, SqlStandIn.Meni("a-kreditskaladatum"),
            Sub(p)
                Datum(p, "txtDatum_Kredit_Do", New Date(2026, 12, 31))
                Datum(p, "txtDatum_Presm", New Date(2027, 2, 15))
                Vnesi(p, "txtGOrgEd", "GR23")
                Vnesi(p, "txtNadPodX", "30")
                Pritisni(p, "cmdPrikazi")
                Skala = Izvestaj("Sifra_oe", "Broj_kredit", "Denovi", "Neplateno", "Skala")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"23|1|45|700|-1"}, Skala)
    End Sub

    ' a-mcpregtrans over all dates for salesmen's group P23: only salesman 23's record, not
    ' salesman 71's (93-servis.sql).
    <Fact>
    Public Sub MerchandiserZapisiZaGrupaPatnici()
        Dim Zapisi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregTrans)(Poraki, SqlStandIn.Meni("a-mcpregtrans"),
            Sub(p)
                Vnesi(p, "txtGrPat", "P23")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Zapisi = Izvestaj("Datum", "Sifra_Pat", "Sifra_Kup", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"2026-12-20|23|000002|Dolu"}, Zapisi)
    End Sub

    ' a-izv_prom_ceni for unit 23 over all dates: "positive stock" keeps 001001 only, "zero stock"
    ' 001002 only; all stock ordered by date (the order list scrolled to its third line) puts
    ' 002001 of 10.6.2031 first.
    <Fact>
    Public Sub PromeniNaCeniPoZalihaIPodreduvanje()
        Dim Poz As String() = Nothing, Nula As String() = Nothing, PoDatum As String() = Nothing
        For Each Izbor As String In {"optPoz", "optNula", "optSite"}
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-izv_prom_ceni"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "23")
                    CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                    CType(SqlStandIn.Kontrola(p, Izbor), RadioButton).Checked = True
                    If Izbor = "optSite" Then CType(SqlStandIn.Kontrola(p, "lstPodr"), ListBox).TopIndex = 2
                    CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                    Pritisni(p, "cmdPrikazi")
                    Dim Redovi As String() = Izvestaj("Sifra_Art", "Kolic")
                    If Izbor = "optPoz" Then Poz = Redovi Else If Izbor = "optNula" Then Nula = Redovi Else PoDatum = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"001001|5"}, Poz)
        Assert.Equal({"001002|0"}, Nula)
        Assert.Equal({"002001|-2", "001002|0", "001001|5"}, PoDatum)
    End Sub

    ' a-izv_zanaplata for unit 23 in June 2031: client class 1 number 23 counts client 002301's
    ' sale (200), with "Kontra" ticked the others' (002302: 30).
    <Fact>
    Public Sub NaplataPoKlasaNaKomintent()
        Dim Klasa As String() = Nothing, Kontra As String() = Nothing
        For Each Bez As Boolean In {False, True}
            Sql.VoEkran(Of WTrgP.PodgIzvNaplata)(Poraki, SqlStandIn.Meni("a-izv_zanaplata"),
                Sub(p)
                    SqlStandIn.Kontrola(p, "txtOrgEd").Text = "23"
                    SqlStandIn.Kontrola(p, "txtProc").Text = "5"
                    CType(SqlStandIn.Kontrola(p, "txtDatOd"), WTrgP.DatumTextBox).Value = New Date(2031, 6, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDatDo"), WTrgP.DatumTextBox).Value = New Date(2031, 6, 30)
                    Vnesi(p, "txtPod1", "23")
                    CType(SqlStandIn.Kontrola(p, "chPod1"), CheckBox).Checked = Bez
                    Pritisni(p, "cmdPrikazi")
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Redovi As String() = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().Single().
                        Rows.Cast(Of DataGridViewRow)().Where(Function(r) Convert.ToString(r.Cells("Sifra_OE").Value) <> "").
                        Select(Function(r) Convert.ToString(r.Cells("Sifra_OE").Value) & "|" & Convert.ToString(r.Cells("Prodazba").Value)).ToArray()
                    Izv.Close()
                    If Bez Then Kontra = Redovi Else Klasa = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"23|200"}, Klasa)
        Assert.Equal({"23|30"}, Kontra)
    End Sub
End Class
