Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Jobs that reached a procedure the SQL stand-in had no file for, which answered as if it found
''' nothing: a-komint's check that no other client has the tax number (sp_ProvKupIstDanocen) or the
''' registration number (sp_ProvKupIstMatBr) being saved, and deleting an invoice made from an
''' order, which frees the order again (sp_BrisiStaNaracReal_PoDokrId). Seed 98zq: unit 80,
''' client 000080.
''' </summary>
<Collection("WTrgP")>
Public Class ProcStandInTests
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

    ''' <summary>
    ''' Runs Rabota on the screen of the menu code. The program's questions and messages are written
    ''' down in Kazani by their text; a question is answered yes only when Da says so, otherwise it
    ''' is closed (no). Any other window goes to Poraki.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Kazani As List(Of String), ByVal Da As Boolean, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = CType(WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing), Form)
                Rabota(m)
                m.Dispose()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.MsgKraj OrElse TypeOf d Is WTrgP.MsgOpst Then
                    Kazani.Add(d.GetType().Name & ": " & CStr(CObj(d).Poraka) & If(TypeOf d Is WTrgP.MsgKraj, "|" & CStr(CObj(d).Poraka2), ""))
                    If Da AndAlso TypeOf d Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)
    End Sub

    ''' <summary>A new client 81 typed with Pole's value, then confirmed.</summary>
    Private Sub NovKlient(ByVal Pole As String, ByVal Vrednost As String, ByVal Kazani As List(Of String))
        VoMaska("a-komint", Kazani, False,
            Sub(m)
                Vnesi(m, "txtSifra", "81")
                Vnesi(m, "txtIme", "Kupuvac 81")
                Vnesi(m, "txtAdresa", "Ulica 81")
                Vnesi(m, "txtMesto", "Skopje")
                Vnesi(m, Pole, Vrednost)
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Application.DoEvents()
            End Sub)
    End Sub

    <Fact>
    Public Sub KlientSoIstiotDanocenBrojPrasuva()
        ' Client 000080 already has tax number 4080000000001: the program names it and asks whether
        ' to go on; no leaves the new client unsaved.
        Dim Kazani As New List(Of String)
        NovKlient("txtDanocen", "4080000000001", Kazani)
        Assert.Equal({"MsgKraj: Imakupsodanocen| 000080.   Prodolzi"}, Kazani.ToArray())
        Assert.Empty(Poraki)
        Assert.DoesNotContain("SP_ZacuvajKomint @Sifra_Kup='000081'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KlientSoIstiotMaticenBrojPrasuva()
        ' Client 000080 already has registration number 8000001.
        Dim Kazani As New List(Of String)
        NovKlient("txtMatBr", "8000001", Kazani)
        Assert.Equal({"MsgKraj: Imakupsomaticen| 000080.   Prodolzi"}, Kazani.ToArray())
        Assert.Empty(Poraki)
        Assert.DoesNotContain("SP_ZacuvajKomint @Sifra_Kup='000081'", Sql.Log())
    End Sub

    <Fact>
    Public Sub BrisenjeNaDokumentOdNarackaJaOslobodduvaNarackata()
        ' Order 80/55/1 was taken whole into invoice 80/10/1, so a-nar_prod refuses to change it;
        ' once the invoice is deleted (yes to the question), the order opens for a change again.
        Dim Kazani As New List(Of String)
        Dim OtvoriNarac = Sub()
                              VoMaska("a-nar_prod", Kazani, False,
                                  Sub(n)
                                      For Each p As String() In {({"txtSifra_oe", "80"}), ({"txtSifra_nar", "55"}), ({"txtBroj_nar", "1"})}
                                          Dim Pole As Control = SqlStandIn.Kontrola(n, p(0))
                                          Pole.Focus()
                                          Pole.Text = p(1)
                                      Next
                                      SqlStandIn.Kontrola(n, "txtSifra_kup").Focus()
                                      Application.DoEvents()
                                  End Sub)
                              Kazani.Add("|")
                          End Sub
        OtvoriNarac()
        VoMaska("a-matdok", Kazani, True,
            Sub(e)
                Vnesi(e, "txtSifra_oe", "80")
                Vnesi(e, "txtSifra_dok", "10")
                Vnesi(e, "txtBroj_dok", "1")
                Kazani.Add("|")
                CType(SqlStandIn.Kontrola(e, "cmdBrisi"), Button).PerformClick()
                Application.DoEvents()
            End Sub)
        OtvoriNarac()
        Assert.Contains("EXEC SP_BrisiDokr @Sifra_oe=80, @Sifra_dok=10, @Broj_Dok=1", Sql.Log())
        Assert.Equal("MsgOpst: Nar izm real ne", Kazani(0))
        Assert.Equal("|", Kazani.Last())
        Assert.Equal(1, Kazani.Where(Function(k) k = "MsgOpst: Nar izm real ne").Count())
        Assert.Empty(Poraki)
    End Sub

End Class
