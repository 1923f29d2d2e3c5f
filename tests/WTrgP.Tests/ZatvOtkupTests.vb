Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Jobs against the SQL Server stand-in (seed/98zo-zatvotkup.sql): a-zatvnal closes a
''' journal whose client posting balances it, a-vnes_finodb finds the account the screen looks up in
''' capitals, and a-otkupmleko lists a mark's suppliers for a new day's first receipt and,
''' after a row failed, saves again only that row.
''' </summary>
<Collection("WTrgP")>
Public Class ZatvOtkupTests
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

    ''' <summary>Clicks a button as a user does: the button takes the focus first.</summary>
    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        Dim k As Button = CType(SqlStandIn.Kontrola(Ekran, Ime), Button)
        k.Focus()
        Application.DoEvents()
        k.PerformClick()
    End Sub

    ''' <summary>A value read through the program's own connection (modPrv.cn).</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub ZatvoranjeGoZatvoraNalogotSoKomintentskaStavka()
        Dim Tekst As String = "", Status As Object = Nothing
        Sql.VoEkran(Of WTrgP.ObrZatvNalog)(Poraki, SqlStandIn.Meni("a-zatvnal"),
            Sub(o)
                ' Journal 10/1: the invoice F-100's client posting (1180 debit, in AvtVrski) against
                ' the income of 1180 on 7600 balances.
                CType(SqlStandIn.Kontrola(o, "btnZatv"), RadioButton).Checked = True
                Vnesi(o, "txtSifNal", "10")
                Vnesi(o, "txtBrNal", "1")
                ' Journals dated from 1.1.2026 (the screen's default is 1 January of this year to yesterday).
                CType(SqlStandIn.Kontrola(o, "txtDatOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                Kopce(o, "cmdObrabotka")
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                Status = Procitaj("SELECT Sts_Kniz FROM Nalozi WHERE Sifra_Nal = 10 AND Broj_Nal = 1")
            End Sub)
        Assert.Contains("Postapkata zavrsi", Tekst)
        Assert.DoesNotContain("ima saldo", Tekst)
        Assert.Equal("D", Status)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub FinOdobrenijaGoNaoguvaKontotoIFakturata()
        Dim Konto As String = "", Tekst As String = ""
        ' The screen takes invoices from its (greyed) start date, 1 January of this year unless Konfig
        ' PocDatFakZaOdob gives one: set through a-konfigizm to 1.1.2026, so that F-190 of November
        ' 2026 counts in later years too; the next login reads it.
        Dim Konfig = Sub(Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(e)
                                 Vnesi(e, "txtPole", "PocDatFakZaOdob")
                                 ' A field with no value yet asks for its type (char proposed) and size.
                                 If SqlStandIn.Kontrola(e, "cboDataType").Visible Then Vnesi(e, "cboDataType", "char") : Vnesi(e, "txtGolemina", "10")
                                 Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                                 Kopce(e, "cmdObrabotka")
                                 Application.DoEvents()
                             End Sub)
                     End Sub
        Konfig("2026-01-01")
        Try
            Sql.VoEkran(Of WTrgP.ObrOdobrenija)(Poraki, SqlStandIn.Meni("a-vnes_finodb"),
                Sub(o)
                    ' The screen looks up the account after "120" (sp_lkpSleden @Nacin 'SLEDEN'): 1200,
                    ' on which buyer 000003's invoice F-190 of November was paid within its term; payments of
                    ' November 2026 (the screen's default ends today, where later seeds' payments come in).
                    Konto = SqlStandIn.Kontrola(o, "txtKto").Text
                    CType(SqlStandIn.Kontrola(o, "txtDatOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                    CType(SqlStandIn.Kontrola(o, "txtDatDo"), DateTimePicker).Value = New Date(2026, 11, 30)
                    Vnesi(o, "txtPecOdob", "N")
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Application.DoEvents()
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub)
        Finally
            Konfig("")
        End Try
        Assert.Equal("1200", Konto)
        Assert.Contains("VNESENI SE 1 STAVKI", Tekst)
        Assert.Contains("@Sifra_Kup='000003', @Dolzi=-59, @Pobaruva=0", Sql.Log())
    End Sub

    <Fact>
    Public Sub OtkupNaMlekoGoPrimaPrvotoMlekoNaDenot()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrOtkupMleko)(Poraki, SqlStandIn.Meni("a-otkupmleko"),
            Sub(m)
                ' Unit 1, article 001001 on 12.12.2026, the suppliers of mark 78: cooperant 780001,
                ' who has delivered nothing yet, is listed; his 50 typed in his row is saved.
                Dim Prikazi = Function() As String()
                                  Vnesi(m, "txtOrgEd", "1")
                                  Vnesi(m, "txtSifraArt", "001001")
                                  CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 12)
                                  Dim Oznaka = CType(SqlStandIn.Kontrola(m, "txtDrugo1"), WTrgP.OpstComboBoxSoSifra)
                                  Oznaka.Focus()
                                  Oznaka.OdberiZapisTocnaSifra("78")
                                  m.SelectNextControl(Oznaka, True, True, True, True)
                                  Kopce(m, "cmdPrik")
                                  Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                                  Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", {"sifkup", "imekup", "kol", "brdok"}.Select(Function(k) Lista.Pole(k, r).Trim()))).
                                      Where(Function(s) s.Trim("|"c) <> "").ToArray()
                              End Function
                Pred = Prikazi()
                Dim Stavki = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Stavki.OdiNaRedicaKolona(1, "kol")
                SqlStandIn.Kontrola(m, "txtKolicina").Text = "50"
                Stavki.OdiNaRedicaKolona(1, "kol")
                Kopce(m, "cmdObrabotka")
                Posle = Prikazi()
            End Sub)
        Assert.Equal({"780001|Kooperant 78||"}, Pred)
        Assert.Contains("Vneseni se 1 dok.", Assert.Single(Poraki))
        Assert.Equal({"780001|Kooperant 78|50.0000|1"}, Posle)
        Assert.Contains("@KDrugo1='78'", Sql.Log())
    End Sub

    <Fact>
    Public Sub OtkupNaMlekoPoNeuspesenRedNePovtoruvaZacuvaniot()
        Dim Poslednata As String = "", Brojki As Object = Nothing
        Sql.VoEkran(Of WTrgP.ObrOtkupMleko)(Poraki, SqlStandIn.Meni("a-otkupmleko"),
            Sub(m)
                ' The purchase unit 983 (its own receipt numbers), article 001001 on 13.12.2026, the two
                ' cooperants of mark 71.
                Dim Stavki = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Dim Prikazi = Sub()
                                  Vnesi(m, "txtOrgEd", "983")
                                  Vnesi(m, "txtSifraArt", "001001")
                                  CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 13)
                                  Dim Oznaka = CType(SqlStandIn.Kontrola(m, "txtDrugo1"), WTrgP.OpstComboBoxSoSifra)
                                  Oznaka.Focus()
                                  Oznaka.OdberiZapisTocnaSifra("71")
                                  m.SelectNextControl(Oznaka, True, True, True, True)
                                  Kopce(m, "cmdPrik")
                              End Sub
                Dim Kolicina = Sub(Red As Integer, Kol As String, Potoa As Integer)
                                   Stavki.OdiNaRedicaKolona(Red, "kol")
                                   SqlStandIn.Kontrola(m, "txtKolicina").Text = Kol
                                   Stavki.OdiNaRedicaKolona(Potoa, "kol")
                               End Sub
                ' 710002's 30 is saved; listed again, 710001 gets 40 and 710002 35, but another
                ' station has meanwhile removed 710002's receipt, so only 710001's is saved.
                Prikazi()
                Kolicina(2, "30", 1)
                Kopce(m, "cmdObrabotka")
                Prikazi()
                Kolicina(1, "40", 2)
                Kolicina(2, "35", 1)
                Procitaj("DELETE FROM Stavr WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Kup = '710002' AND Sifra_dok = 88)")
                Procitaj("DELETE FROM Dokr WHERE Sifra_Kup = '710002' AND Sifra_dok = 88")
                Kopce(m, "cmdObrabotka")
                ' Processing again retries only the row that failed.
                Kopce(m, "cmdObrabotka")
                Poslednata = Poraki.Last()
                Brojki = Procitaj("SELECT COUNT(*) FROM Dokr WHERE Sifra_Kup = '710001' AND Sifra_dok = 88")
            End Sub)
        Assert.Contains("Vneseni se 0 dok. neuspesni zapisi 1", Poslednata)
        Assert.Equal(1, Convert.ToInt32(Brojki))
    End Sub

End Class
