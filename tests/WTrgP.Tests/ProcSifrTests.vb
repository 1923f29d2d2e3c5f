Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Procedures of consignment documents in a currency (a-konsdok, MaskKonsDok), typed into
''' the screen as a user does, against unit 82's data (seed/98zs-procsifr.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ProcSifrTests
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

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The rows of a NasLstEd grid (the named columns, joined by |), empty rows left out.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ' The texts of the labels and text boxes of a window (the program's own dialogs).
    Private Shared Function Natpisi(ByVal c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is Label OrElse TypeOf k Is TextBox, {k.Text}, Natpisi(k)))
    End Function

    ' Logs in, opens the menu code and hands its screen of type T to Akcija. The program's own
    ' questions and dialogs (MsgKraj, Izbor) are answered "Vo red"; every window that comes up is
    ' written down in Poraki, and message boxes are closed.
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = Nothing
                            Try
                                Da = TryCast(SqlStandIn.Kontrola(f, "KopceDA"), Button)
                            Catch ex As Exception
                            End Try
                            Poraki.Add(If(TypeOf f Is WTrgP.MsgOpst, CType(f, WTrgP.MsgOpst).Poraka, If(Da Is Nothing, SqlStandIn.TekstNaPoraka(f), String.Join(" ", Natpisi(f)))))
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

    <Fact>
    Public Sub KonsignaciskiDokumentSeZacuvuvaMenuvaIBrise()
        Dim Zaglavje As String = Nothing, Prvo As String() = Nothing, Vtoro As String() = Nothing, PoBrisenje As String = Nothing
        Dim Kluc = Sub(m As Form)
                       Vnesi(m, "txtSifOE", "82") : Vnesi(m, "txtSifDok", "820") : Vnesi(m, "txtBrDok", "2")
                   End Sub
        VoMaska(Of WTrgP.MaskKonsDok)("a-konsdok",
            Sub(m)
                ' A new receipt into consignment 82/820/2 from supplier 820001 in EUR: 10 kg of flour,
                ' whose price (2.50) the unit's earlier receipt proposes; Potvrdi (F8) saves it (the
                ' amount it asks for is taken as proposed).
                Kluc(m)
                Vnesi(m, "txtSifKup", "820001") : Vnesi(m, "txtSifVal", "978") : Vnesi(m, "txtKurs", "61.5") : Vnesi(m, "txtECD", "ECD-822")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(1, "sifart") : Vnesi(m, "txtSifArt", "001001")
                Lista.OdiNaRedicaKolona(1, "kolic") : Vnesi(m, "txtKolic", "10")
                Lista.OdiNaRedicaKolona(2, "sifart")
                Pritisni(m, "cmdPotv")
                ' Reopened by its number it comes back as saved; the quantity changed to 12 and the
                ' customs document to ECD-823, saved.
                Kluc(m)
                Zaglavje = String.Join(" ", {"txtSifKup", "txtSifVal", "txtKurs", "txtECD"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                Prvo = Redovi(m, "lstStavki", "sifart", "kolic", "devcena")
                Vnesi(m, "txtECD", "ECD-823")
                Lista.OdiNaRedicaKolona(1, "kolic") : Vnesi(m, "txtKolic", "12")
                Lista.OdiNaRedicaKolona(2, "sifart")
                Pritisni(m, "cmdPotv")
                Kluc(m)
                Vtoro = {SqlStandIn.Kontrola(m, "txtECD").Text}.Concat(Redovi(m, "lstStavki", "sifart", "kolic", "devcena")).ToArray()
                ' Deleted (after the program's question): the number then starts a new document.
                Pritisni(m, "cmdBrisi")
                Kluc(m)
                PoBrisenje = CType(m, WTrgP.MaskKonsDok).MojKonsDok.SostObj.ToString() & " " & Redovi(m, "lstStavki", "sifart").Length
            End Sub)
        Assert.Equal("820001 978 61.500000 ECD-822", Zaglavje)
        Assert.Equal({"001001|10.0000|2.5000"}, Prvo)
        Assert.Equal({"ECD-823", "001001|12.0000|2.5000"}, Vtoro)
        Assert.Equal("DefiniranNov 0", PoBrisenje)
        ' Each save asks for the amount (the grid's sum, and on a change the stored one), the delete asks first.
        Assert.Equal({"Nas iznos 25.00 Fra iznos 25.00", "Nas iznos 30.00 Fra iznos 25.0000", "Dali moze bris"}, Poraki.Take(3).Select(Function(p) p.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub StavkataSeZacuvuvaSoStapkataOdTarifata()
        ' A new receipt 82/820/3 of 10 kg of flour (001001, tariff 002 at 5 %): the line is saved
        ' with the rate its grid row holds, 5, not 0.
        VoMaska(Of WTrgP.MaskKonsDok)("a-konsdok",
            Sub(m)
                Vnesi(m, "txtSifOE", "82") : Vnesi(m, "txtSifDok", "820") : Vnesi(m, "txtBrDok", "3")
                Vnesi(m, "txtSifKup", "820001") : Vnesi(m, "txtSifVal", "978") : Vnesi(m, "txtKurs", "61.5") : Vnesi(m, "txtECD", "ECD-824")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(1, "sifart") : Vnesi(m, "txtSifArt", "001001")
                Lista.OdiNaRedicaKolona(1, "kolic") : Vnesi(m, "txtKolic", "10")
                Lista.OdiNaRedicaKolona(2, "sifart")
                Pritisni(m, "cmdPotv")
            End Sub)
        Assert.Matches("EXEC sp_ZacuvajDevStavKons [^\n]*@Broj_Kons='?3'?[^\n]*@Sifra_Art='001001'[^\n]*@PTar='002', @POsn=5[,.]", Sql.Log())
    End Sub
End Class
