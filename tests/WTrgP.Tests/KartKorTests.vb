Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Customer cards and loyalty. Each job is run in its screen as a user does, from the
''' stored rows of seed/98q-kartkor.sql: unit 55, client 550001 with holders 55000001 (300 charged,
''' 100 paid) and 55000002 (150 charged), their register sales of June 2024; unit 1's e-mail holders
''' 55000011 and 55000012.
''' </summary>
<Collection("WTrgP")>
Public Class KartKorTests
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

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
    End Sub

    ''' <summary>The rows the newest report window shows in its print viewer, cells joined by "|"; the window is closed.</summary>
    Private Shared Function Pecatenje() As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().First()
        Dim Redovi As String() = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value).Replace(".0000", "").Replace(".00", "")))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Runs a-grpuplkor for client 550001 up to 30.6.2024 and returns its message.</summary>
    Private Function GrupnaUplata() As String
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrGrupnaUplKor)(Poraki, SqlStandIn.Meni("a-grpuplkor"),
            Sub(o)
                Vnesi(o, "txtSifKup", "550001")
                Datum(o, "txtDatDo", New Date(2024, 6, 30))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Return Poraka
    End Function

    <Fact>
    Public Sub GrupnaUplataGoZatvoraDolgotNaKartickite()
        Dim Prva As String = GrupnaUplata(), Vtora As String = GrupnaUplata()
        Dim Uplata As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl"),
            Sub(m)
                Vnesi(m, "txtSifraOe", "1")
                Vnesi(m, "txtBrojSka", "4204")
                Datum(m, "txtDatumSka", New Date(2024, 6, 30))
                Vnesi(m, "txtSifraKor", "55000001")
                Uplata = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        Assert.Empty(Poraki)
        ' 55000001 owed 200 and 55000002 150: two payments; the second run finds nothing owed.
        Assert.StartsWith("Vneseni 2 uplati", Prva)
        Assert.StartsWith("Vneseni 0 uplati", Vtora)
        Assert.Equal("550001|200.00", Uplata)
        Assert.Contains("EXEC SP_ZacuvajKartProm @Sifra_Mark=1, @Sifra_Oe=1, @Sifra_Kor='55000002', @Sifra_Nac=99, @Datum_Ska='2024-06-30 00:00:00.000', @Broj_Ska=4205, @Dolzi=0, @Pobaruva=150", Sql.Log())
    End Sub

    <Fact>
    Public Sub UplatataSeNaogaSpoedBrojot()
        Dim Najdeno As String = Nothing
        ' With a default unit for card payments (Konfig DefOrgKartProm), the number of the stored
        ' payment 4203 alone brings its holder, name, date and amount.
        Izvrsi("UPDATE Konfig SET DefOrgKartProm = '1'")
        Try
            Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl"),
                Sub(m)
                    ' The list keeps the date as the machine shows it and reads it back
                    ' (Konv.TxtVoDate): here on a Macedonian machine.
                    Dim Kultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("mk-MK")
                    Vnesi(m, "txtBrojSka", "4203")
                    Threading.Thread.CurrentThread.CurrentCulture = Kultura
                    Najdeno = String.Join("|", SqlStandIn.Kontrola(m, "txtSifraKor").Text, SqlStandIn.Kontrola(m, "lblImeKor").Text,
                                          CDate(CType(SqlStandIn.Kontrola(m, "txtDatumSka"), Object).Value).ToString("yyyy-MM-dd"), SqlStandIn.Kontrola(m, "txtIznos").Text)
                    Pritisni(m, "cmdPonisti")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET DefOrgKartProm = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal("00004203|Elena Karticna|2026-12-08|200,00", Najdeno)
        Assert.Contains("EXEC sp_PodigniKartProm_ZaUpl @Sifra_Mark='1', @Sifra_Oe='1', @Sifra_Nac='99', @FraUpl='U', @Broj_Ska='4203'", Sql.Log())
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub GrupnaUplataBezKomintent()
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrGrupnaUplKor)(Poraki, SqlStandIn.Meni("a-grpuplkor"),
            Sub(o)
                Datum(o, "txtDatDo", New Date(2024, 6, 30))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("VNESETE KOMINTENT", Poraka)
    End Sub
    <Fact>
    Public Sub PromenaNaAktivnostNaKartickiteNaKomintent()
        Dim Poraka As String = Nothing, Aktiven As String = Nothing, Kazani As New List(Of String)
        Sql.VoEkran(Of WTrgP.ObrPromKartKor)(Poraki, SqlStandIn.Meni("a-prom_kartkor"),
            Sub(o)
                ' No client: the program's own message, nothing changed.
                Vnesi(o, "txtAkcija", "D")
                Pritisni(o, "cmdObrabotka")
                Kazani.AddRange(Poraki) : Poraki.Clear()
                ' The limit of the client's active holders, then every holder inactive.
                CType(SqlStandIn.Kontrola(o, "btnLimit"), RadioButton).Checked = True
                Vnesi(o, "txtSifra_Kup", "550001")
                Vnesi(o, "txtLimit", "5000")
                Vnesi(o, "txtAkcija", "D")
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                CType(SqlStandIn.Kontrola(o, "btnAktiven"), RadioButton).Checked = True
                Vnesi(o, "txtSifra_Kup", "550001")
                Vnesi(o, "txtAktiven", "N")
                Vnesi(o, "txtAkcija", "D")
                Pritisni(o, "cmdObrabotka")
                Poraka &= "/" & SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Sql.VoEkran(Of WTrgP.MaskKartKor)(Poraki, SqlStandIn.Meni("a-vnes_kor"),
            Sub(m)
                For Each Pole As String() In {({"txtSifOe", "55"}), ({"txtSifKor", "55000002"})}
                    SqlStandIn.Kontrola(m, Pole(0)).Focus()
                    SqlStandIn.Kontrola(m, Pole(0)).Text = Pole(1)
                Next
                SqlStandIn.Kontrola(m, "txtImeKor").Focus()
                Application.DoEvents()
                Aktiven = SqlStandIn.Kontrola(m, "txtImeKor").Text & "|" & SqlStandIn.Kontrola(m, "txtLimit").Text & "|" & SqlStandIn.Kontrola(m, "txtAktiven").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Vnesete Komintent"}, Kazani.Select(Function(t) t.Trim()).ToArray())
        Assert.Equal("Izmenet limit za korisnicite od komintent 550001 Limit=5000/Izmenet status za korisnicite od komintent 550001 Aktiven=N", Poraka)
        Assert.Equal("Goran Klubski|5000.00|N", Aktiven)
        Assert.Contains("SQL: Update KartKor Set Aktiven = @Aktiven, IzmenetNa=GetDate(), IzmenetOd=User_Name() Where Sifra_Kup = @Sifra_Kup -- @Aktiven='N', @Sifra_Kup='550001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub TopListaNaKartickiOdProdazbiteNaEdinicata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdKartKorAPT5)(Poraki, SqlStandIn.Meni("a-top_poart_kartkor"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Vnesi(p, "txtOrgEd", "55")
                ' The screen hands the dates on as text read day first: a day past 12 reads the same in any culture.
                Datum(p, "txtOd", New Date(2024, 5, 15))
                Datum(p, "txtDo", New Date(2024, 6, 30))
                Pritisni(p, "cmdPrikazi")
                Redovi = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 55's June 2024 receipts on the two cards, the biggest value first.
        Assert.Equal({"55000002|Goran Klubski|550002|Caj 55 20 kesi|kom|3|225", "55000001|Vesna Klubska|550001|Kafe 55 200g|kom|4|220",
                      "55000001|Vesna Klubska|550002|Caj 55 20 kesi|kom|1|75"}, Redovi)
        Assert.Contains("EXEC sp_KartProm_Analitika @Sifra_OE=55, @Datum_Ska_Od='2024-05-15 00:00:00.000', @Datum_Ska_Do='2024-06-30 00:00:00.000', @Sifra_Kup=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaPoKorisniciNaKlubot()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSpecPromKor)(Poraki, SqlStandIn.Meni("a-spec_prod_po_kor_sos"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Vnesi(p, "txtOrgEd", "55")
                Datum(p, "txtOd", New Date(2024, 6, 1))
                Datum(p, "txtDo", New Date(2024, 6, 30))
                ' Neither the old nor the new system ticked: the program's own message.
                CType(SqlStandIn.Kontrola(p, "chkStarSistem"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "chkNovSistem"), CheckBox).Checked = False
                Pritisni(p, "cmdPrikazi")
                Assert.Equal({"Selektiraj star / nov sistem"}, Poraki.Select(Function(t) t.Trim()).ToArray())
                Poraki.Clear()
                CType(SqlStandIn.Kontrola(p, "chkNovSistem"), CheckBox).Checked = True
                Pritisni(p, "cmdPrikazi")
                Redovi = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"55000001|Vesna Klubska|550001|Kafe 55 200g|kom|4|220|295", "55000001|Vesna Klubska|550002|Caj 55 20 kesi|kom|1|75|295",
                      "55000002|Goran Klubski|550002|Caj 55 20 kesi|kom|3|225|225"}, Redovi)
    End Sub
    ''' <summary>
    ''' Opens the menu code's screen and runs Akcija on it; the program's own messages (MsgOpst from
    ''' Msg.Por) go to Kazani, other windows to Poraki.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Kazani As List(Of String), ByVal Akcija As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                Akcija(m)
                m.Close()
            End Sub, Sub(p) Kazani.Add(CStr(CType(p, Object).Poraka).Trim()))
    End Sub

    <Fact>
    Public Sub EPostaDoKorisniciteNaKlubot()
        Dim Adresi As String = Nothing, Kazani As New List(Of String)
        VoMaska("a-mail_jalvarex", Kazani,
            Sub(p)
                Vnesi(p, "txtFrom", "klub55@example.invalid")
                Vnesi(p, "txtKor", "55000011")
                Vnesi(p, "txtKorDo", "55000012")
                Vnesi(p, "txtSubject", "Popust")
                Adresi = SqlStandIn.Kontrola(p, "lblMailDod").Text & "|" & SqlStandIn.Kontrola(p, "lblMailDodDo").Text
                Pritisni(p, "cmdPrikazi")
            End Sub)
        ' The club's holders of unit 1 from 55000011 to 55000012 and their addresses; the one without
        ' a valid address is named in the program's own message and left out.
        Assert.Equal("ana55@example.invalid|boris-bez-adresa", Adresi)
        Assert.Contains("EXEC sp_PregledKorisnici @Sifra_Kor_Od='55000011', @Sifra_Kor_Do='55000012', @Sifra_Oe=1, @KorSoPromet='S', @Sifra_TipKartKor=77", Sql.Log())
        Assert.Single(Kazani)
        Assert.Contains("boris-bez-adresa", Kazani(0))
        ' Sending stops before any mail server is named: Mono has no Windows service list (smtpsvc).
        Assert.Contains("ServiceController.GetServices", Assert.Single(Poraki))
    End Sub
End Class
