Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The checks a buyer's order (a-nar_prod) passes before it may be changed: an order an invoice
''' was made from is refused (sp_DaliRealiziranaNar), and for one whose items the warehouse has
''' already scanned the program asks first (sp_Proveri_Sken_Po_Naracka); and a posted document
''' (a-matdok) cannot be changed (SP_Knizen_Li_E_Dok). Seed 98zj: unit 74.
''' </summary>
<Collection("WTrgP")>
Public Class NaracProcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types into a field of the screen; the next field the test goes to takes it.</summary>
    Private Shared Sub Napisi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String)
        Dim k As Control = SqlStandIn.Kontrola(Ekran, Pole)
        k.Focus()
        k.Text = Tekst
    End Sub

    ''' <summary>Opens the stored order 74/55/Broj on the screen by its number.</summary>
    Private Shared Sub Otvori(ByVal n As Form, ByVal Broj As String)
        Napisi(n, "txtSifra_oe", "74")
        Napisi(n, "txtSifra_nar", "55")
        Napisi(n, "txtBroj_nar", Broj)
        SqlStandIn.Kontrola(n, "txtSifra_kup").Focus()
    End Sub

    <Fact>
    Public Sub CeniPoGrupaPokazuvaStapkataNaDanokot()
        ' a-CenGrOrg: juice 002001 (tariff 001, 18%) shows its VAT rate (sp_DajPosnZaArt).
        Dim Stapka As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskCenGrOrg)(Poraki, SqlStandIn.Meni("a-CenGrOrg"),
            Sub(m)
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtSifArt")
                Pole.Focus()
                Pole.Text = "002001"
                m.SelectNextControl(Pole, True, True, True, True)
                Application.DoEvents()
                Stapka = SqlStandIn.Kontrola(m, "lblPOsn").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("18.00", Stapka)
    End Sub

    <Fact>
    Public Sub ProknizenDokumentNeSeMenuva()
        ' a-matdok: invoice 74/10/1, posted to journal 10/1, reopened and confirmed again.
        Dim Kazani As New List(Of String)
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim e As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-matdok", "", "", "", Nothing, Nothing), Form)
                For Each p As String() In {({"txtSifra_oe", "74"}), ({"txtSifra_dok", "10"}), ({"txtBroj_dok", "1"})}
                    Dim Pole As Control = SqlStandIn.Kontrola(e, p(0))
                    Pole.Focus()
                    Pole.Text = p(1)
                    e.SelectNextControl(Pole, True, True, True, True)
                    Application.DoEvents()
                Next
                CType(SqlStandIn.Kontrola(e, "cmdPotv"), Button).PerformClick()
                Application.DoEvents()
                e.Dispose()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.MsgKraj OrElse TypeOf d Is WTrgP.MsgOpst Then
                    Kazani.Add(d.GetType().Name & ": " & CStr(CObj(d).Poraka))
                    If TypeOf d Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)
        ' Asked whether to go on changing it (yes), the confirmation is refused and nothing is written.
        Assert.Equal({"MsgKraj: Prodolzi izm", "MsgKraj: Prokn dok"}, Kazani.ToArray())
        Assert.Empty(Poraki)
        Assert.DoesNotContain("EXEC SP_IzmeniDokr @Sifra_oe=74", Sql.Log())
    End Sub

    <Fact>
    Public Sub RealiziranaNarackaSeOdbivaASkeniranaPrasuva()
        ' The program's messages and questions by their text; a question is left unanswered (no).
        Dim Kazani As New List(Of String)
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim n As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-nar_prod", "", "", "", Nothing, Nothing), Form)
                Otvori(n, "1")
                Kazani.Add("|")
                Otvori(n, "2")
                n.Dispose()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.MsgKraj OrElse TypeOf d Is WTrgP.MsgOpst Then
                    Kazani.Add(d.GetType().Name & ": " & CStr(CObj(d).Poraka))
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)

        ' Order 1 is refused with the program's message; order 2 asks first, and no stops the change.
        Assert.Equal({"MsgOpst: Nar izm real ne", "|", "MsgKraj: Ima mag stavki nar"}, Kazani.ToArray())
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub F12NaBrojotNaNarackataNudiNarackiteNaEdinicata()
        ' a-nar_prod, unit 93, type 55, F12 on the number: unit 93's orders of that type are listed,
        ' newest first (93/55/2, 93/55/1); the second one picked, its number is typed in.
        Dim Lista As String() = Nothing, Broj As String = Nothing
        Sql.VoEkran(Of WTrgP.frmMatic)(Poraki,
            Sub()
                Dim n As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-nar_prod", "", "", "", Nothing, Nothing), Form)
                Napisi(n, "txtSifra_oe", "93")
                Napisi(n, "txtSifra_nar", "55")
                Dim Pole As Control = SqlStandIn.Kontrola(n, "txtBroj_nar")
                Pole.Focus()
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, {New KeyEventArgs(Keys.F12)})
                Broj = Pole.Text
                n.Dispose()
            End Sub,
            Sub(f)
                Dim l = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                Lista = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("ImeKup", r).Trim() & "|" & l.Pole("Sifra_nar", r).Trim() & "|" & l.Pole("Broj_nar", r).Trim()).ToArray()
                l.OdiNaRedicaKolona(2, "NarID")
                l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Kupuvac|55|2", "Kupuvac|55|1"}, Lista)
        Assert.Equal("1", Broj)
        Assert.Contains("EXEC sp_PodigniNarackiSkrSoID @NarID=", Sql.Log())
    End Sub

    <Fact>
    Public Sub MagacinskiDokumentPrevzemaNarackaOdTipotZaDokumentot()
        ' a-magstavr, a new invoice (10) of unit 93, "...": the order type that goes into invoices
        ' (93) gives the unit's recent orders of that type (93/93/1); picked, its 6 bread fill the items.
        Dim Lista As String() = Nothing, Stavki As String() = Nothing
        Sql.VoEkran(Of WTrgP.frmMatic)(Poraki,
            Sub()
                Dim m As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-magstavr", "", "", "", Nothing, Nothing), Form)
                Napisi(m, "txtSifOETros", "93")
                Napisi(m, "txtSifDok", "10")
                ' Through the number, which proposes the next one, to the client: a new document.
                SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                Application.DoEvents()
                SqlStandIn.Kontrola(m, "txtSifra_kup").Focus()
                Application.DoEvents()
                CType(SqlStandIn.Kontrola(m, "cmdPrikNar"), Button).PerformClick()
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Stavki = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("sifart", r) & "|" & l.Pole("kolic", r)).Where(Function(r) r <> "|").ToArray()
                m.Dispose()
            End Sub,
            Sub(f)
                Dim l = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                Lista = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("ImeKup", r).Trim() & "|" & l.Pole("Sifra_nar", r).Trim() & "|" & l.Pole("Broj_nar", r).Trim()).ToArray()
                l.OdiNaRedicaKolona(1, "NarID")
                l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Kupuvac|93|1"}, Lista)
        Assert.Equal({"930001|6"}, Stavki.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_DajTipNarZaPrik @Sifra_OE='93', @Sifra_Dok='10', @Sifra_Nar=NULL OUTPUT", Sql.Log())
    End Sub

    <Fact>
    Public Sub NarackaNaKupuvacGoDrziSvojotTip()
        ' a-nar_prod opens with its order type 55 set and locked: PageDown in the type field does
        ' not step on to the next order type.
        Dim Tip As String = Nothing
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim n As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-nar_prod", "", "", "", Nothing, Nothing), Form)
                Dim Pole As Control = SqlStandIn.Kontrola(n, "txtSifra_nar")
                Pole.Focus()
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, {New KeyEventArgs(Keys.PageDown)})
                Tip = Pole.Text
                n.Dispose()
            End Sub,
            Sub(d)
                If TypeOf d IsNot WTrgP.MeniKvadr Then Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("55", Tip)
    End Sub
End Class
