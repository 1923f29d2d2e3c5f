Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Jobs that need the settings and files the program ships with: the register's payments
''' to the receipt's two decimals, a right taken away from a database role (Operacii's defaults), a
''' price label laid out by the shipped Konfig.xml, and the collective invoices' review and the card
''' holders' specification in the grid (their layouts beside the program).
''' </summary>
<Collection("WTrgP")>
Public Class PostavkiFajlTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Labeli = Printer
    End Sub

    ''' <summary>A key pressed in a field, as the keyboard raises it.</summary>
    Private Shared Sub Pritisni(ByVal Pole As Control, ByVal Kopce As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Kopce)})
    End Sub

    ''' <summary>Text typed into a field of the screen, key by key, then Enter.</summary>
    Private Shared Sub Tipkaj(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Text = Tekst
        For Each c As Char In Tekst
            Pritisni(Pole, CType(AscW(Char.ToUpperInvariant(c)), Keys))
        Next
        Pritisni(Pole, Keys.Enter)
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

    <Fact>
    Public Sub SmetkataNaKasataSeZacuvuvaSoDecimalite()
        ' A juice of 88.50 sold at the register, paid with 100 in cash: the sale (type 100) is stored
        ' with the total the fiscal receipt gives, 88.50, and its payments with the receipt's cash
        ' 100 and change (KUSUR) 11.50.
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' The register asks for the cashier's login; the payment window takes the cash.
                Using Tajmer As New Timer With {.Interval = 200}
                    Dim Videni As New List(Of Form)
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x)).ToList()
                                Videni.Add(f)
                                If TypeOf f Is WTrgP.KorNajavi Then
                                    SqlStandIn.VnesiNajava(f, "operator", "lozinka")
                                ElseIf TypeOf f Is WTrgP.NorrelorNacKasaGrid Then
                                    Tipkaj(f, "txtIznos", "100")
                                    Klikni(f, "btnPnlPotvrdi")
                                Else
                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            Next
                        End Sub
                    Tajmer.Start()
                    SqlStandIn.Meni("a-prod")()
                    Dim k As WTrgP.MaskProd = g.MdiChildren.OfType(Of WTrgP.MaskProd)().Single()
                    Tipkaj(k, "txtSifArt", "002001")
                    Tipkaj(k, "txtKolic", "1")
                    Pritisni(SqlStandIn.Kontrola(k, "txtSerBr"), Keys.Enter)
                    Klikni(k, "cmdPotvPec")
                    k.Dispose()
                End Using
            End Sub))

        Dim Smetka As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Single(Function(l) l.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=1, @Sifra_dok=100,"))
        Assert.Matches("@Toc200=88\.50?,", Smetka)
        Dim Plakanja As String() = Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC RK_ZacuvajKPlkProm @Sifra_oe=1, @Grp_Kasa=100,")).Select(Function(l) Text.RegularExpressions.Regex.Match(l, "@Iznos=([^,]*),").Groups(1).Value).ToArray()
        Assert.Equal({"100", "-11.50"}, Plakanja)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PravoOdzemenoNaGrupataDbOwnerVaziZaOperatorot()
        ' The operator takes a-konfceni away from his own role db_owner: at the next login the screen
        ' is refused (with the operations' defaults a-privil writes the right taken away).
        Sql.VoEkran(Of WTrgP.MaskPriv)(Poraki, SqlStandIn.Meni("a-privil"),
            Sub(e)
                Vnesi(e, "txtGrupa", "db_owner")
                Dim Priv As WTrgP.BazaPriv = CType(GetType(WTrgP.MaskPriv).GetField("_MoiPriv", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e), WTrgP.BazaPriv)
                Dim Konfceni As WTrgP.BazaPriv.Privilegija = Priv.SitePrivil.Where(Function(r) r IsNot Nothing).SelectMany(Function(r) r.Skip(1)).First(Function(p) p.Operacija = "a-konfceni")
                ' "Moze" off, "Ne moze" on.
                Konfceni.NaEkranPrez(1).Checked = False
                Konfceni.NaEkranPrez(2).Checked = True
                Klikni(e, "cmdPotv")
                Klikni(e, "cmdKraj")
            End Sub)
        Poraki.Clear()
        Dim Otvoren As Boolean = False
        Sql.VoEkran(Of WTrgP.MaskKonfCeni)(Poraki, SqlStandIn.Meni("a-konfceni"), Sub(e) Otvoren = True)

        Assert.Contains("EXEC sp_ZacuvajPrivilegija @Sifra_GrKor='db_owner', @Operacija='a-konfceni', @Gener_moze='N'", Sql.Log())
        Assert.False(Otvoren)
        ' The program's refusal ("Nedov ovlast") is the one window that came.
        Assert.Single(Poraki)
    End Sub

    <Fact>
    Public Sub EtiketataSePecatiRasporedenaSoIsporacaniotKonfig()
        ' a-pec_labeli with the shipped Konfig.xml, only the printer named (Stampac, as the README
        ' says): today's price change of sugar 001002 prints one label with name, code and barcode
        ' apart, and the barcode's bars under the code.
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-konfig-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Papka)
        Dim Pred As String() = Directory.GetFiles(Labeli.Spool, "d*")
        Sql.VoEkran(Of WTrgP.PodgPecLabeli)(Poraki,
            Sub()
                File.WriteAllText(Path.Combine(Papka, "Konfig.xml"), File.ReadAllText(Path.Combine(Sql.Papka, "Konfig.xml")).Replace("</Konfig>", "<Stampac>Labeli</Stampac></Konfig>"))
                SqlStandIn.Postavi("PatekaKonfig", Papka & Path.DirectorySeparatorChar)
                SqlStandIn.Meni("a-pec_labeli")()
            End Sub,
            Sub(p) Klikni(p, "cmdPrikazi"))
        Dim Novi As String() = Directory.GetFiles(Labeli.Spool, "d*").Except(Pred).ToArray()
        Assert.True(Novi.Length = 1, "Printed jobs: " & Novi.Length & "; " & String.Join(" | ", Poraki))
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Novi(0)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Redovi As String() = Gs.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.Trim()).ToArray()
        Gs.WaitForExit()
        ' The bars: the filled rectangles of the page (cairo's PostScript: "x y m f").
        Dim Lenti As Integer = Text.RegularExpressions.Regex.Matches(File.ReadAllText(Novi(0)), "(?m)^[0-9.]+ [0-9.]+ m f$").Count
        Directory.Delete(Papka, True)

        ' Top down: the name, the code, the barcode's digits (the price's whole part does not print
        ' under Mono: README).
        Assert.Equal({"SECER KRISTAL 1KG", "001002", "5310000000029"}, Redovi.Take(3))
        Assert.True(Lenti > 20, "Bars: " & Lenti)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PregledNaZbirniFakturiNaEkran()
        ' a-pregl-zbdok with "Ekran": unit 95's collective invoice 145/1 of 20.4.2027 in the grid
        ' (laid out by the shipped sp_Pregl_ZbDok.xml), with its delivery note 140/5.
        Dim Redovi As String() = {}
        Sql.VoEkran(Of WTrgP.PodgPregZbDokr)(Poraki, SqlStandIn.Meni("a-pregl-zbdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtTipDok", "145")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2027, 4, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2027, 4, 30)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Not IsDBNull(r("Broj_Dok"))).Select(Function(r) r("Broj_Dok").ToString() & " " & r("Dokument").ToString() & " " & CDec(r("Toc200")).ToString("0")).ToArray()
                Izv.Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("1 95/140/5 3000", Redovi)
    End Sub

    <Fact>
    Public Sub SpecifikacijaPoKorisniciNaEkran()
        ' a-spec_prod_po_kor_jalvarex with "Ekran": the club's sales by card holder and article in the
        ' grid, laid out by the shipped rk_Specif_Korisnici_PoArt_KLUB_Z.xml (the procedure's name
        ' and the screen's suffix): holder 00005201's 2 kg of flour for 110 (seed/98o-pregledi.sql).
        Dim Redovi As String() = {}
        Sql.VoEkran(Of WTrgP.PodgSpecPromKor)(Poraki, SqlStandIn.Meni("a-spec_prod_po_kor_jalvarex"),
            Sub(p)
                ' Documents from 1.1.2026 (the screen's default is 1 January of this year).
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Not IsDBNull(r("Sifra_Kor"))).Select(Function(r) r("Sifra_Kor").ToString() & " " & r("Sifra_Art").ToString() & " " & CDec(r("Kolic")).ToString("0") & " " & CDec(r("Vrednost")).ToString("0")).ToArray()
                Izv.Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("00005201 001001 2 110", Redovi)
    End Sub

End Class
