Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' a-trospatn's loaded row saved with its own date, and a-cen_so_zal's
''' and a-mag_sost's "Prik na" group chosen with the mouse where the screen shows it.
''' </summary>
<Collection("WTrgP")>
Public Class DatumPrikNaTests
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

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ' a-trospatn, unit 86 from 1.1 to 12.11.2026: its seeded fuel cost of 12.11 loads into the grid and,
    ' saved as it is, is written again on 12.11 (not 11.12).
    <Fact>
    Public Sub VcitaniotRedSeZacuvuvaSoSvojotDatum()
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-trospatn", "", "", "", Nothing, Nothing)
                                                  VnesiDatum(m, "txtPocDat", New Date(2026, 1, 1))
                                                  VnesiDatum(m, "txtKrDat", New Date(2026, 11, 12))
                                                  Vnesi(m, "txtSifra_oe", "86")
                                                  Pritisni(m, "cmdPotv")
                                                  m.Close()
                                              End Sub, Sub(k) Pritisni(k, "KopceDA"))
        Assert.Empty(Poraki)
        Dim Zapis As String = Sql.Log().Split(CChar(vbLf)).Last(Function(r) r.Contains("EXEC SP_ZacuvajTrosPatn @Sifra_Oe='86'"))
        Assert.Contains("@Opis='Gorivo 86'", Zapis)
        Assert.Contains("@Datum_Dok='2026-11-12 00:00:00.000'", Zapis)
    End Sub

    ''' <summary>
    ''' A mouse click at the middle of an option as the screen shows it: the click goes to the
    ''' topmost control found at that spot, which checks the option only if it is the option itself.
    ''' </summary>
    Private Shared Sub KlikniNaMesto(ByVal Ekran As Form, ByVal Ime As String)
        Dim Opcija As RadioButton = CType(SqlStandIn.Kontrola(Ekran, Ime), RadioButton)
        Dim Tocka As Point = Opcija.PointToScreen(New Point(Opcija.Width \ 2, Opcija.Height \ 2))
        Dim Pogodena As Control = Ekran
        Do
            Dim Dete As Control = Pogodena.GetChildAtPoint(Pogodena.PointToClient(Tocka))
            If Dete Is Nothing Then Exit Do
            Pogodena = Dete
        Loop
        If Pogodena Is Opcija Then Opcija.PerformClick()
        Application.DoEvents()
    End Sub

    ' a-cen_so_zal, unit 30 on 31.12.2031 (no price titles in the seed, so "Koi cena ?" holds no box):
    ' Ekran clicked where the screen shows it, Prik shows the price list in a window's grid.
    <Fact>
    Public Sub CenovnikSoZalihaNaEkranIzbranSoKlik()
        Dim Redovi As String() = Nothing, Ekran As Boolean = False
        Sql.VoEkran(Of WTrgP.PodgCenSoZal)(Poraki, SqlStandIn.Meni("a-cen_so_zal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "30")
                CType(SqlStandIn.Kontrola(p, "chNaDatum"), CheckBox).Checked = True
                VnesiDatum(p, "txtDatum", New Date(2031, 12, 31))
                KlikniNaMesto(p, "btnEkran")
                Ekran = CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked
                If Not Ekran Then Exit Sub
                Pritisni(p, "cmdPrikazi")
                Dim Kraj As Date = Date.Now.AddSeconds(60)
                Do While Not Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any() AndAlso Date.Now < Kraj
                    Application.DoEvents()
                Loop
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().FirstOrDefault()
                If Izv Is Nothing Then Exit Sub
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) Convert.ToString(r("Sifra_Art")).Trim()).Where(Function(s) s <> "").ToArray()
                Izv.Close()
            End Sub)
        Assert.True(Ekran)
        Assert.Empty(Poraki)
        Assert.NotNull(Redovi)
        Assert.Contains("030001", Redovi)
    End Sub

    ' a-mag_sost (Ekran is its default): Print, then Ekran, each clicked where the screen shows it;
    ' its "Grp po" group ends above "Prik na", so both are chosen.
    <Fact>
    Public Sub SostavNaMagDokumentEkranIzbranSoKlik()
        Dim Print As Boolean = False, Ekran As Boolean = False
        Sql.VoEkran(Of WTrgP.PodgWHM)(Poraki, SqlStandIn.Meni("a-mag_sost"),
            Sub(p)
                KlikniNaMesto(p, "btnPrint")
                Print = CType(SqlStandIn.Kontrola(p, "btnPrint"), RadioButton).Checked
                KlikniNaMesto(p, "btnEkran")
                Ekran = CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked
            End Sub)
        Assert.True(Print, "Print")
        Assert.True(Ekran, "Ekran")
        Assert.Empty(Poraki)
    End Sub
End Class
