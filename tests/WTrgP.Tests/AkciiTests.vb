Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Promotions and their reviews, packaging reports, vehicles, projects and routes (issue 23, seed
''' 98g-akcii.sql: unit 43's promotion sales of July 2027 in package 004309 of promotion AK43).
''' </summary>
<Collection("WTrgP")>
Public Class AkciiTests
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
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>The rows of the report window the screen opened in the viewer (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>Runs a report screen in the viewer with the fields typed in order (a DateTimePicker
    ''' takes a date as yyyy-MM-dd): the rows as Red gives them; Pred runs on the screen before Prikazi.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ByVal Red As Func(Of DataGridViewRow, String),
                                          Optional ByVal Pred As Action(Of T) = Nothing) As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = Date.Parse(Vrednosti(i)) Else Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                If Pred IsNot Nothing Then Pred(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Rezultat = Izvestaj(Red)
            End Sub)
        Return Rezultat
    End Function

    Private Shared Function Broj(ByVal r As DataGridViewRow, ByVal Kolona As String) As String
        Return CDec(r.Cells(Kolona).Value).ToString("0.##")
    End Function

    Private Shared ReadOnly Akcii As String() = {"txtOrgEd", "txtOd", "txtDo"}
    Private Shared ReadOnly Jul As String() = {"43", "2027-07-01", "2027-07-31"}

    <Fact>
    Public Sub ZbirnaAkciskaProdazbaPoArtikli()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-zbpoart_akcii", Akcii, Jul,
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        ' Coffee 6 + 3 at 50, biscuits 3 + 2 at 58, 5 % off; the 2 coffee outside the promotion are left out.
        Assert.Equal({"004301 9 427.5", "004302 5 275.5"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_ZbirenPoArt @Sifra_Art_Osnoven=NULL, @Sifra_Art_Paket=NULL, @Sifra_OE=43", Sql.Log())
    End Sub

    <Fact>
    Public Sub AkciskaProdazbaPoPaketi()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-preglprod_akcii", Akcii, Jul,
            Function(r) r.Cells("Sifra_Art_Paket").Value & " " & Broj(r, "Br_Paketi") & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        Assert.Equal({"004309 5 703"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_ZbirenPoPaket", Sql.Log())
    End Sub

    <Fact>
    Public Sub DetalenPregledNaAkciskataProdazba()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-detpregl_akcii", {"txtArtOd", "txtOrgEd", "txtOd", "txtDo"}, {"004302", "43", "2027-07-01", "2027-07-31"},
            Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Art_Paket").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        Assert.Equal({"1 004309 3 165.3", "2 004309 2 110.2"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_DetalenPregled @Sifra_Art_Osnoven='004302'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KontrolenPregledGiNaogjaOdstapuvanjata()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-kontr_akcii", {"txtSifraDok", "txtOrgEd", "txtOd", "txtDo"}, {"10", "43", "2027-07-01", "2027-07-31"},
            Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Ocek_Kolic"))
        Assert.Empty(Poraki)
        ' Invoice 2 sold two packages with 3 coffee where 4 belong.
        Assert.Equal({"2 004301 3 4"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_Kontrolen @Sifra_Art_Osnoven=NULL, @Sifra_Dok=10", Sql.Log())
    End Sub

    <Fact>
    Public Sub PresmetkaNaAkciskiotRabat()
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPresmAkcRabat)(Poraki, SqlStandIn.Meni("a-presmakcrabat"),
            Sub(e)
                ' Without a unit the screen says so.
                Klikni(e, "cmdObrabotka")
                Vnesi(e, "txtSifra_Oe", "43")
                CType(SqlStandIn.Kontrola(e, "txtDatOd"), DateTimePicker).Value = New Date(2027, 8, 1)
                CType(SqlStandIn.Kontrola(e, "txtDatDo"), DateTimePicker).Value = New Date(2027, 8, 31)
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        Assert.Equal({"Vnesete Organizaciona edinica"}, Poraki.Select(Function(p) p.Split(ChrW(10))(0)).ToArray())
        Poraki.Clear()
        Assert.Contains("zavr", Poraka)
        ' Invoice 3 of 5.8. now carries the promotion's 5 %.
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-detpregl_akcii", Akcii, {"43", "2027-08-01", "2027-08-31"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Uces") & " " & Broj(r, "Iznos"))
        Assert.Equal({"004301 5 95", "004302 5 55.1"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_tlk_Zapisi @Sifra_Oe='43'", Sql.Log())
    End Sub
End Class
