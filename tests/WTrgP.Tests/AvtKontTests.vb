Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The automatic accounting (a-azurdok, obrKniz) against the SQL Server stand-in (seed
''' 98zb-avtkont.sql, unit 66): the screen's fields typed as a user does, its own button pressed, the
''' journal entries read back from the stand-in's database, and the program's own message for a
''' harmless mistake.
''' </summary>
<Collection("WTrgP")>
Public Class AvtKontTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Starts the program and runs Akcija in its main window; each dialog is written down in Poraki and answered No (Yes where its text holds one of Da).</summary>
    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv), ParamArray Da() As String)
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                Dim Tekst As String = SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text))
                                Poraki.Add(Tekst)
                                f.DialogResult = If(Da.Any(Function(d) Tekst.Contains(d)), DialogResult.Yes, DialogResult.No)
                            Next
                        End Sub
                    Odgovor.Start()
                    Akcija(g)
                    Da = Da.Concat({"Ponisti vns"}).ToArray()
                    For Each f As Form In g.MdiChildren
                        f.Close()
                        Application.DoEvents()
                    Next
                End Using
            End Sub))
    End Sub

    Private Shared Function Kontroli(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Kontroli(x)))
    End Function

    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>Types Vrednost (Nothing: leaves the text) into the field and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        If Vrednost IsNot Nothing Then c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Ekran As Form, ByVal Ime As String) As String
        Return SqlStandIn.Kontrola(Ekran, Ime).Text
    End Function

    ''' <summary>One value read from the stand-in's database over the program's own connection.</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sets Konfig daliavtkont (or Pole) through a-konfigizm; the next login reads it.</summary>
    Private Sub AvtKontiranje(ByVal Vrednost As String, Optional ByVal Pole As String = "daliavtkont")
        VoProgram(Sub(g)
                      Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                      Vnesi(e, "txtPole", Pole) : Vnesi(e, "txtGolemina", Math.Max(1, Vrednost.Length).ToString()) : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                      Kopce(e, "cmdObrabotka")
                  End Sub)
    End Sub

    ''' <summary>Posts unit 66's (or OrgEd's) document Tip/Broj by a-azurdok with Konfig daliavtkont D (and the Konfig field Pole set to Divizii where given); returns the screen's message.</summary>
    Private Function Knizi(ByVal Tip As String, ByVal Broj As String, Optional ByVal Divizii As String = "", Optional ByVal Pole As String = "divizspec", Optional ByVal OrgEd As String = "66") As String
        Dim Rezultat As String = ""
        AvtKontiranje("D")
        If Divizii <> "" Then AvtKontiranje(Divizii, Pole)
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          Vnesi(e, "txtOrgEd", OrgEd) : Vnesi(e, "txtSifDok", Tip) : Vnesi(e, "txtBrDokOd", Broj)
                          Datum(e, "txtDatOd", New Date(2024, 1, 1))
                          Kopce(e, "cmdObrabotka")
                          Rezultat = Tekst(e, "TekstPoraki").Trim()
                      End Sub)
        Finally
            If Divizii <> "" Then AvtKontiranje("", Pole)
            AvtKontiranje("N")
        End Try
        Return Rezultat
    End Function

    ''' <summary>The journal entries of unit 66's (or OrgEd's) document Tip/Broj as account:debit/credit, in their order.</summary>
    Private Shared Function Stavki(ByVal Tip As Integer, ByVal Broj As Integer, Optional ByVal OrgEd As Integer = 66) As String
        Return Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || v.Dolzi || '/' || v.Pobaruva AS r FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID " &
                                         "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = " & OrgEd & " AND Sifra_dok = " & Tip & " AND Broj_dok = " & Broj & ") ORDER BY v.RbrNalog)"))
    End Function

    <Fact>
    Public Sub NematerijalenDokumentSeKnizi()
        Dim Zapisi As String = ""
        Dim Rezultat As String = Knizi("660", "1")
        VoProgram(Sub(g) Zapisi = Stavki(660, 1))
        Assert.StartsWith("A`urirano za dokument 66/660 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_DajNematerDokZaAzur @Sifra_oe='66', @Sifra_Dok=660", Sql.Log())
        Assert.Contains("EXEC sp_IznPoTarPoNematerDok @DokrID=", Sql.Log())
        ' The client's total, the services without tax and the VAT.
        Assert.Equal("66120:472/0 66760:0/400 66230:0/72", Zapisi)
    End Sub

    <Fact>
    Public Sub NematerijalenDokumentPoArtikliBezKonto()
        Dim Neazuriran As Object = Nothing
        ' The mistake: service 66003 of invoice 661/1, posted by its articles' accounts, names no account.
        Dim Rezultat As String = Knizi("661", "1")
        VoProgram(Sub(g) Neazuriran = Procitaj("SELECT IFNULL(Broj_nal, 0) FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 661 AND Broj_dok = 1"))
        Assert.Contains("EXEC sp_IznPoTarPoNematerDokPoArt @DokrID=", Sql.Log())
        Assert.Contains(Poraki, Function(p) p.Contains("Art bez kto 66-661/1"))
        Assert.StartsWith("NE SE A@UR", Rezultat)
        Assert.Equal(0L, Convert.ToInt64(Neazuriran))
    End Sub

    <Fact>
    Public Sub ZbirenDokumentSeKnizi()
        Dim Zapisi As String = "", Stavki As String = ""
        ' Summary invoice 665/5 of unit 66 with its service notes 665/6 and 665/7.
        Dim Rezultat As String = Knizi("665", "5")
        VoProgram(Sub(g)
                      Zapisi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || g.Dolzi || '/' || g.Pobaruva AS r FROM GStav g " &
                                                         "WHERE g.Kto_Anal LIKE '66%' AND date(g.Datum_Dok) = '2024-06-05' ORDER BY g.RbrNalog)"))
                      Stavki = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(Broj_dok || ':' || Sifra_nal || '/' || Broj_nal, ' ') FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 665"))
                  End Sub)
        Assert.StartsWith("A`urirano za dokument 66/665 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_DajDokZbZaAzur @Sifra_oe='66', @Sifra_Dok=665", Sql.Log())
        Assert.Contains("EXEC sp_PodigniDokrZbStaZaAzur @DokrZbID=", Sql.Log())
        ' The client's total and the VAT from the summary (the services' rule at 0 on it), the services of each note.
        Assert.Equal("66120:531/0 66230:0/81 66760:0/0 66760:0/150 66760:0/300", Zapisi)
        ' The notes carry the journal of their summary.
        Assert.Matches("^6:10/\d+ 7:10/\d+$", Stavki)
    End Sub

    <Fact>
    Public Sub DokumentSeDeliPoDiviziiNaArtikli()
        Dim Delovi As String = ""
        ' Receipt 20/1 of unit 66 with articles of divisions 661 and 662.
        Dim Rezultat As String = Knizi("20", "1", "D")
        VoProgram(Sub(g) Delovi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || d.Dolzi || '/' || d.Pobaruva || ':' || d.Sifra_Div AS r " &
                                                             "FROM GstAnDiv d JOIN GStav g ON g.GStID = d.GStID JOIN AvtVrski v ON v.GStID = g.GStID " &
                                                             "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20 AND Broj_dok = 1) ORDER BY d.Sifra_Div)")))
        Assert.StartsWith("A`urirano za dokument 66/20 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("@Sifra_Kup=NULL, @OdrediImaPovDivVoDok='D'", Sql.Log())
        Assert.Contains("EXEC sp_IznPoTarPoDokPoDivOdArt @DokrID=", Sql.Log())
        ' The goods' posting (300, its account kept by division) split by its articles' divisions.
        Assert.Equal("66600:200/0:661 66600:100/0:662", Delovi)
    End Sub

    <Fact>
    Public Sub DokumentSeDeliPoDiviziiIKontaNaArtikli()
        Dim Delovi As String = ""
        ' Receipt 10/20/1 of unit 10 with articles of divisions 1001 and 1002 on accounts 10610 and 10620,
        ' its rule posting by the articles' accounts (Po_Art_Kto D, mapped to 10611 and 10621).
        Dim Rezultat As String = Knizi("20", "1", "D", OrgEd:="10")
        VoProgram(Sub(g) Delovi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || d.Dolzi || '/' || d.Pobaruva || ':' || d.Sifra_Div AS r " &
                                                             "FROM GstAnDiv d JOIN GStav g ON g.GStID = d.GStID JOIN AvtVrski v ON v.GStID = g.GStID " &
                                                             "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 10 AND Sifra_dok = 20 AND Broj_dok = 1) ORDER BY g.Kto_Anal, d.Sifra_Div)")))
        Assert.StartsWith("A`urirano za dokument 10/20 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_IznPoTarPoDokPoDivOdArtPoKto @DokrID=", Sql.Log())
        ' Each article's goods on its own account, under its own division.
        Assert.Equal("10611:200/0:1001 10621:100/0:1002", Delovi)
    End Sub

    <Fact>
    Public Sub DokumentSoArtikalBezDivizija()
        Dim Neazuriran As Object = Nothing
        ' The mistake: receipt 20/2 holds article 66013 of no division next to one of division 661.
        Knizi("20", "2", "D")
        VoProgram(Sub(g) Neazuriran = Procitaj("SELECT IFNULL(Broj_nal, 0) FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20 AND Broj_dok = 2"))
        Assert.Contains(Poraki, Function(p) p.Contains("Imaartbezdiv 66-/2"))
        Assert.Equal(0L, Convert.ToInt64(Neazuriran))
    End Sub

    <Fact>
    Public Sub ArtikliNaKontoTrosokNaDobavuvac()
        Dim Rezultat As String = Knizi("662", "1", "D", "ktotroskup")
        Dim Zapisi As String = ""
        VoProgram(Sub(g) Zapisi = Stavki(662, 1))
        Assert.StartsWith("A`urirano za dokument 66/662 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_IznPoTarPoDokPoArtKtoTros @DokrID=", Sql.Log())
        ' The goods on supplier 660001's cost account, the VAT, the supplier's total.
        Assert.Equal("66710:100/0 1300:18/0 2200:0/118", Zapisi)
    End Sub

    <Fact>
    Public Sub ArtikliNaKontoNaGrupa()
        Dim Rezultat As String = Knizi("663", "1", "GRP66", "ktoodgrpknizgrdok")
        Dim Zapisi As String = ""
        VoProgram(Sub(g) Zapisi = Stavki(663, 1))
        Assert.StartsWith("A`urirano za dokument 66/663 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_IznPoTarPoDokPoArtKtoGrp @DokrID=", Sql.Log())
        ' The goods on the account of their group 001, the VAT, the supplier's total.
        Assert.Equal("66720:100/0 1300:18/0 2200:0/118", Zapisi)
    End Sub

    <Fact>
    Public Sub ZbirenDokumentSeDeliPoDiviziiNaArtikli()
        Dim Delovi As String = ""
        ' Summary invoice 667/5 of unit 66 over notes of divisions 661 and 662.
        Dim Rezultat As String = Knizi("667", "5", "D")
        VoProgram(Sub(g) Delovi = Convert.ToString(Procitaj("SELECT GROUP_CONCAT(r, ' ') FROM (SELECT g.Kto_Anal || ':' || d.Dolzi || '/' || d.Pobaruva || ':' || d.Sifra_Div AS r " &
                                                             "FROM GstAnDiv d JOIN GStav g ON g.GStID = d.GStID WHERE g.Kto_Anal = '66770' ORDER BY d.Sifra_Div)")))
        Assert.StartsWith("A`urirano za dokument 66/667 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Contains("EXEC sp_IznPoTarPoDokZbPoDivOdArt @DokrZbID=", Sql.Log())
        ' Each note's goods on 66770 with the division of its articles.
        Assert.Equal("66770:0/200:661 66770:0/100:662", Delovi)
    End Sub

    <Fact>
    Public Sub PraviloSePrikazuvaSoKodotIPakKnizi()
        ' a-avtkont: unit 92's rules of the service invoices (KNIZ92, USLUGA66) show each amount as
        ' the code typed in the grid; saved again from the screen (Potvrdi), they still post invoice
        ' 92/660/1: the client's total, the services without tax and the VAT.
        Dim Pravila As String = "", Zapisi As String = ""
        VoProgram(Sub(g)
                      Dim m As WTrgP.MaskAvtKont = Otvori(Of WTrgP.MaskAvtKont)(g, "a-avtkont")
                      Vnesi(m, "txtSifGrOrg", "KNIZ92") : Vnesi(m, "txtSifGrDok", "USLUGA66")
                      Dim Lista = CType(SqlStandIn.Kontrola(m, "lstAvtKont"), WTrgP.NasLstEd)
                      Pravila = String.Join(" ", Enumerable.Range(1, 3).Select(Function(r) Lista.Pole("kto", r).Trim() & "|" & Lista.Pole("koji", r).Trim()))
                      Kopce(m, "cmdPotv")
                  End Sub)
        Dim Rezultat As String = Knizi("660", "1", OrgEd:="92")
        VoProgram(Sub(g) Zapisi = Stavki(660, 1, 92) & " " & Convert.ToString(Procitaj("SELECT GROUP_CONCAT(KojIznos, ',') FROM AvtKont WHERE Sif_GrOrg = 'KNIZ92'")))
        Assert.Equal("66120|9 66760|0 66230|2", Pravila)
        Assert.StartsWith("A`urirano za dokument 92/660 - 1 dokumenti vo nalog 10/", Rezultat)
        Assert.Equal("66120:236/0 66760:0/200 66230:0/36 9 fin-iznos,0 dok-netobezddv,2 dok-ddv", Zapisi)
    End Sub
    Public Sub AlternativniSemiNaKnizenjeSoAvtAltKniz()
        ' Konfig AvtAltKniz (a-konfigizm): a-azurdok lists for the receipts (20, group PRIEM) the
        ' standard scheme and the other groups of documents that have booking rules, PRIEM not among them.
        Dim Semi As String() = Nothing
        AvtKontiranje("D", "avtaltkniz")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.obrKniz = Otvori(Of WTrgP.obrKniz)(g, "a-azurdok")
                          Vnesi(e, "txtOrgEd", "66") : Vnesi(e, "txtSifDok", "20")
                          Semi = CType(SqlStandIn.Kontrola(e, "lstAltKniz"), ComboBox).Items.Cast(Of WTrgP.OpstSifrovnik)().Select(Function(p) p.Sifra.Trim()).ToArray()
                      End Sub)
        Finally
            AvtKontiranje("", "avtaltkniz")
        End Try
        Assert.Equal("STDSEMA", Semi(0))
        Assert.Contains("DFF", Semi)
        Assert.Contains("UVOZ", Semi)
        Assert.DoesNotContain("PRIEM", Semi)
        Assert.Contains("EXEC sp_DajAltKniz @Sifra_Dok='20'", Sql.Log())
    End Sub

End Class
