Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Processing screens whose run or option called a procedure the stand-in lacked,
''' each run as a user does it on seed/99e-obr.sql (unit 90).
''' </summary>
<Collection("WTrgP")>
Public Class ObrOpcTests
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
        Ekran.SelectNextControl(Aktivna(Ekran), True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>The field that has the focus (inside the screen's containers).</summary>
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Pole As String, ByVal Datum As Date)
        Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker)
        k.Focus()
        k.Value = Datum
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Opcija As String)
        CType(SqlStandIn.Kontrola(Ekran, Opcija), RadioButton).Checked = True
    End Sub

    ''' <summary>Runs a statement on the stand-in over a connection of its own (before the program logs in).</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Pole As String, ByVal Da As Boolean)
        CType(SqlStandIn.Kontrola(Ekran, Pole), CheckBox).Checked = Da
    End Sub

    ''' <summary>Reads one value from the stand-in over the program's own connection.</summary>
    Private Shared Function Procitaj(ByVal Upit As String) As String
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Dim v As Object = k.ExecuteScalar()
            If TypeOf v Is Decimal OrElse TypeOf v Is Double Then Return Convert.ToDecimal(v).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
            Return Convert.ToString(v)
        End Using
    End Function

    <Fact>
    Public Sub AkciskiRabatPoedinecno()
        ' a-presmakcrabat with Poedinecno: the package's tea and honey take 4 % and 10 %, the tea sold on
        ' its own takes tea's 4 % too.
        Dim Poraka As String = Nothing, Rabati As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPresmAkcRabat)(Poraki, SqlStandIn.Meni("a-presmakcrabat"),
            Sub(e)
                Vnesi(e, "txtSifra_Oe", "90")
                CType(SqlStandIn.Kontrola(e, "txtDatOd"), DateTimePicker).Value = New Date(2027, 9, 1)
                CType(SqlStandIn.Kontrola(e, "txtDatDo"), DateTimePicker).Value = New Date(2027, 9, 30)
                Izberi(e, "optPoedinecno")
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Rabati = Procitaj("SELECT group_concat(Sifra_Art || ' ' || CAST(Uces AS INT), ', ') FROM (SELECT Sifra_Art, Uces FROM Stavr WHERE Sifra_OE = 90 AND Sifra_Dok = '10' AND Broj_Dok = 1 ORDER BY RBr)")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("zavr", Poraka)
        Assert.Equal("900001 4, 900002 10, 900001 4", Rabati)
        Assert.Contains("EXEC sp_AkciiPromo_tlk_Zapisi_Poedinecno @Sifra_Oe='90'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PopisniListiDoZadadenIznos()
        ' a-genpop with a count value of 800: the stock of tea 16 and honey 4 (at 45 and 220, 1600 in all,
        ' both within what came in since 1.9.) is halved onto the sheet.
        Dim Poraka As String = Nothing, Lista As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrGenPopis)(Poraki, SqlStandIn.Meni("a-genpop"),
            Sub(e)
                Vnesi(e, "txtSifOE", "90")
                VnesiDatum(e, "txtDatum", New Date(2027, 9, 30))
                Vnesi(e, "txtSumaPopis", "800")
                VnesiDatum(e, "txtPocDatVlez", New Date(2027, 9, 1))
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Lista = Procitaj("SELECT group_concat(Sifra_art || ' ' || CAST(Popis AS INT), ', ') FROM (SELECT Sifra_art, Popis FROM LPopis WHERE IDPopis = 90 ORDER BY Rbr)")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Uspesno", Poraka.Trim())
        Assert.Equal("900001 8, 900002 2", Lista)
        Assert.Contains("EXEC sp_VlezKol @Sifra_OE='90'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromenaNaSifraNaArtikal()
        ' a-prom-artsif: a new code of 5 characters is refused and logged as not done; salt 900020 then
        ' becomes 900021, its receipt line with it, and the change is logged as done.
        Dim Poraka As String = Nothing, Posle As String = Nothing, Log As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPromSifArt)(Poraki, SqlStandIn.Meni("a-prom-artsif"),
            Sub(e)
                Vnesi(e, "txtSifArt", "900020")
                Vnesi(e, "txtSifArtNova", "90002")
                Klikni(e, "cmdObrabotka")
                Vnesi(e, "txtSifArt", "900020")
                Vnesi(e, "txtSifArtNova", "900021")
                Klikni(e, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Posle = Procitaj("SELECT (SELECT ImeArt FROM KatArt WHERE Sifra_Art = '900021') || ' ' || (SELECT COUNT(*) FROM KatArt WHERE Sifra_Art = '900020') || ' ' || (SELECT Kolic FROM Stavr WHERE Sifra_OE = 90 AND Sifra_Dok = '20' AND Broj_Dok = 2)")
                Log = Procitaj("SELECT group_concat(Sifra_Art_Nov || ' ' || Uspesno, ', ') FROM PromKatSifra WHERE Sifra_Art_Star = '900020' AND Sifra_Art_Nov IN ('90002', '900021')")
            End Sub)
        ' The refusal's message window.
        Assert.Single(Poraki)
        Assert.Equal("900020 -> 900021 Gotovo", Poraka.Trim())
        Assert.Equal("Sol 1kg 0 10", Posle)
        Assert.Equal("90002 N, 900021 D", Log)
    End Sub

    <Fact>
    Public Sub PromenaNaCenaSoNabavnaDogovorenaIKasa()
        ' a-promcen in the workstation's unit 1 (Konfig.xml MojaOrgEd) with Konfig Promc_NabC 'D' (purchase
        ' price typed too), vrzi_dogc_org 1 (unit 1's price is the agreed price) and OgrPromArtIma 'P' (the
        ' operator may change prices of subgroup 000001 only), "APT5" ticked: juice (000002) is refused; oil
        ' gets 118 in unit 1, purchase price 85, the agreed price 118, and its row waits for unit 1's registers.
        Dim Posle As String = Nothing, Prenos As String = Nothing, Prazno As String = Nothing
        Izvrsi("UPDATE Konfig SET Promc_NabC = 'D', vrzi_dogc_org = '1', OgrPromArtIma = 'P'")
        Izvrsi("INSERT INTO Priv_User (NIme_User, TipPrivil, PodTipPrivil, PrivilSodrz) VALUES ('operator', 'PromCena', 'P', '000001')")
        Try
            Sql.VoEkran(Of WTrgP.ObrPromCena)(Poraki, SqlStandIn.Meni("a-promcen"),
                Sub(e)
                    Stikliraj(e, "chKasa", False)
                    Stikliraj(e, "chKasaAPT5", True)
                    Vnesi(e, "txtSifArt", "900030")
                    Prazno = SqlStandIn.Kontrola(e, "txtSifArt").Text
                    Vnesi(e, "txtSifArt", "900031")
                    Vnesi(e, "txtNovaCena", "118")
                    Vnesi(e, "txtNabCena", "85")
                    Klikni(e, "cmdObrabotka")
                    Posle = Procitaj("SELECT r.KrajnaCena || ' ' || k.Nabavna || ' ' || k.DogCena FROM KatArt k JOIN RazlCeni r ON r.Sifra_Art = k.Sifra_Art AND r.Sifra_OE = 1 WHERE k.Sifra_Art = '900031'")
                    Prenos = Procitaj("SELECT Sifra_Art || ' ' || ImeArt || ' ' || Cena FROM PodatociZaPrenos WHERE Sifra_OE = 1")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET Promc_NabC = NULL, vrzi_dogc_org = NULL, OgrPromArtIma = NULL")
            Izvrsi("DELETE FROM Priv_User WHERE TipPrivil = 'PromCena'")
        End Try
        Assert.Equal("", Prazno)
        Assert.Equal("118 85 118", Posle)
        Assert.Equal("900031 Maslo 1l 118", Prenos)
        Assert.Contains("EXEC sp_Kor_PromCena @ImeNaKorisnik='operator', @Sifra_Art='900030', @Tip_Podelba='P'", Sql.Log())
        Assert.Contains("EXEC rk_Podatoci_Za_Prenos_EdenArt @Sifra_oe=1, @Sifra_artN='900031'", Sql.Log())
    End Sub

    <Fact>
    Public Sub BackupPoNovo()
        ' a-backupbaza with Konfig backupponovo 'D': the database is copied into the folder Konfig.xml names
        ' (PatekaBackup), as wtrg_FULL_<date and time>.bak.
        Dim Papka As String = IO.Path.Combine(IO.Path.GetTempPath(), "obr-backup-" & Sql.Port)
        Dim Poraka As String = Nothing
        IO.Directory.CreateDirectory(Papka)
        IO.File.WriteAllText(IO.Path.Combine(Papka, "Konfig.xml"), IO.File.ReadAllText(IO.Path.Combine(Sql.Papka, "Konfig.xml")).Replace("</Konfig>", "<PatekaBackup>" & Papka & "/</PatekaBackup></Konfig>"))
        Izvrsi("UPDATE Konfig SET backupponovo = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrBackupBaza)(Poraki,
                Sub()
                    SqlStandIn.Postavi("PatekaKonfig", Papka & IO.Path.DirectorySeparatorChar)
                    SqlStandIn.Meni("a-backupbaza")()
                End Sub,
                Sub(e)
                    Klikni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                End Sub)
            Assert.Empty(Poraki)
            Assert.Equal("Novo - Uspesno", Poraka)
            Dim Kopii As String() = IO.Directory.GetFiles(Papka, "wtrg_FULL_*.bak")
            Assert.Single(Kopii)
            Assert.Equal("SQLite format 3", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(Kopii(0)), 0, 15))
        Finally
            Izvrsi("UPDATE Konfig SET backupponovo = NULL")
            IO.Directory.Delete(Papka, True)
        End Try
        Assert.Contains("EXEC sp_BackUpDataBase @databaseName='wtrg', @backupType='F', @BackupFolder='" & Papka & "/\'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZbirnaBeleskaSoCenaOdMaslenosta()
        ' a-obrzbpri with Konfig PresmOtkSamoSoMasl 'D' for client 009001 up to 31.10.2027: the 100 l of the
        ' intake 90/88/1 at 30 with 3.5 % fat become a collective note (unit 301, type 2) at 30 x 3.5 = 105,
        ' the fat kept on the item in hundredths.
        Dim Beleska As String = Nothing
        Izvrsi("UPDATE Konfig SET PresmOtkSamoSoMasl = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrZbPri)(Poraki, SqlStandIn.Meni("a-obrzbpri"),
                Sub(o)
                    Vnesi(o, "txtSifKupOd", "009001")
                    Vnesi(o, "txtSifKupDo", "009001")
                    CType(SqlStandIn.Kontrola(o, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2027, 10, 31)
                    Klikni(o, "cmdObrabotka")
                    Beleska = Procitaj("SELECT d.Sifra_oe || '/' || d.Sifra_dok || ' ' || s.Sifra_Art || ' ' || CAST(s.Kolic AS INT) || ' ' || s.DokCena || ' ' || s.Proc_Rand FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID WHERE d.Sifra_Kup = '009001' AND d.Sifra_dok = 2")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PresmOtkSamoSoMasl = NULL")
        End Try
        Assert.Equal("301/2 004001 100 105 350", Beleska)
        Assert.Contains("EXEC sp_DajDokZaDokrVoZbirni @Datum_Do='2027-10-31 00:00:00.000', @Sifra_Kup_Od='009001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZbirnaBeleskaGiSobiraIstiteArtikli()
        ' a-obrzbpri for supplier 000002 up to 12.11.2025: after the 150 l of raw milk (004001) of the
        ' intake 301/88/2 comes 301/88/3 with 5 tea (900001) and then 50 l of milk; the note holds
        ' 200 l of milk and 5 tea.
        Dim Beleska As String = Nothing
        Izvrsi("INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc) " &
               "VALUES (301, 88, 3, 'V', '2', 10, 0, '000002', '2025-11-12', 'N', 0)")
        Izvrsi("INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena) " &
               "SELECT d.DokrID, 301, 88, 3, s.RBr, d.Datum_dok, s.Art, '000002', 'V', s.Kolic, s.Cena, s.Cena, s.Cena, s.Cena, 5, '002', 0, 'N' " &
               "FROM Dokr d JOIN (SELECT 1 AS RBr, '900001' AS Art, 5 AS Kolic, 30 AS Cena UNION ALL SELECT 2, '004001', 50, 32) s WHERE d.Sifra_oe = 301 AND d.Sifra_dok = 88 AND d.Broj_dok = 3")
        Sql.VoEkran(Of WTrgP.ObrZbPri)(Poraki, SqlStandIn.Meni("a-obrzbpri"),
            Sub(o)
                Vnesi(o, "txtSifKupOd", "000002")
                Vnesi(o, "txtSifKupDo", "000002")
                CType(SqlStandIn.Kontrola(o, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 12)
                Klikni(o, "cmdObrabotka")
                Beleska = Procitaj("SELECT group_concat(Sifra_Art || ' ' || CAST(Kolic AS INT), ', ') FROM (SELECT Sifra_Art, Kolic FROM Stavr " &
                                   "WHERE DokrID = (SELECT MAX(DokrID) FROM Dokr WHERE Sifra_Kup = '000002' AND Sifra_dok = 2) ORDER BY RBr)")
            End Sub)
        Assert.Equal("004001 200, 900001 5", Beleska)
    End Sub

    ''' <summary>Runs a-raskn-promet for unit 90 on Den with Konfig Dokr_100_Po_Smetki set to Nacin; returns the issues made that day as number:article quantity.</summary>
    Private Function Rasknizi(ByVal Nacin As String, ByVal Den As Date) As String
        Dim Izdatnici As String = Nothing
        Izvrsi("UPDATE Konfig SET Dokr_100_Po_Smetki = '" & Nacin & "'")
        Try
            Sql.VoEkran(Of WTrgP.ObrRasknProm)(Poraki, SqlStandIn.Meni("a-raskn-promet"),
                Sub(o)
                    Vnesi(o, "txtOrgEd", "90")
                    CType(SqlStandIn.Kontrola(o, "txtOd"), WTrgP.DatumTextBox).Value = Den
                    Klikni(o, "cmdObrabotka")
                    Izdatnici = Procitaj("SELECT group_concat(r, ', ') FROM (SELECT d.Sifra_dok || '/' || d.Broj_dok || ':' || s.Sifra_Art || ' ' || (s.Kolic + 0) AS r FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID " &
                                         "WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 98 AND date(d.Datum_dok) = '" & Den.ToString("yyyy-MM-dd") & "' ORDER BY d.Broj_dok, s.RBr)")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET Dokr_100_Po_Smetki = NULL")
        End Try
        Return Izdatnici
    End Function

    <Fact>
    Public Sub RasknizuvanjeNaKafeIPoSmetki()
        ' 'K', a cafe: 3.11.'s sandwiches go out as 0.3 ham and 3 bread, the juices as themselves, in one issue.
        Assert.Equal("98/1:900030 3, 98/1:900041 0.3, 98/1:900042 3", Rasknizi("K", New Date(2027, 11, 3)))
        ' 'D', one issue per bill: 4.11.'s bills of 2 and 1 sandwiches.
        Assert.Equal("98/2:900041 0.2, 98/2:900042 2, 98/3:900041 0.1, 98/3:900042 1", Rasknizi("D", New Date(2027, 11, 4)))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_RaskPrometKaf @Za_Datum='2027-11-03 00:00:00.000', @Sifra_Oe='90'", Sql.Log())
        Assert.Contains("EXEC sp_RaskProm_1_za_1 @Za_Datum='2027-11-04 00:00:00.000', @Sifra_Oe='90'", Sql.Log())
    End Sub

    ''' <summary>Runs a-vnes_finodb with Konfig set by Konfig for client 009001's payments of Den (no print).</summary>
    Private Sub Odobrenija(ByVal Konfig As String, ByVal Den As Date)
        ' The screen takes invoices from its greyed start date, 1 January of this year unless Konfig
        ' PocDatFakZaOdob names a day: 1.1.2027, so that the invoices of September 2027 count in
        ' later years too.
        Izvrsi("UPDATE Konfig SET PocDatFakZaOdob = '2027-01-01', " & Konfig)
        Try
            Sql.VoEkran(Of WTrgP.ObrOdobrenija)(Poraki, SqlStandIn.Meni("a-vnes_finodb"),
                Sub(o)
                    CType(SqlStandIn.Kontrola(o, "txtDatOd"), DateTimePicker).Value = Den
                    CType(SqlStandIn.Kontrola(o, "txtDatDo"), DateTimePicker).Value = Den
                    Vnesi(o, "txtSifKup", "009001")
                    Vnesi(o, "txtPecOdob", "N")
                    Klikni(o, "cmdObrabotka")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PocDatFakZaOdob = NULL, DaliKomSpecRabat = NULL, SpecFormaPecSpecRabatKomint = NULL, DenaMaxRabPlakOdOrg = NULL, OdobrDenaMalRabat = NULL, OdobrDenaGolemRabat = NULL, ProcOdob = NULL")
        End Try
    End Sub

    <Fact>
    Public Sub FinansiskiOdobrenijaPoRabatiNaKlientot()
        ' The client's special 6 % for F-901: 70.8 of 1180, 71 as the document rounds it.
        Odobrenija("DaliKomSpecRabat = 'D'", New Date(2027, 9, 5))
        ' Two discounts, F-902 paid within unit 90's 10 days of the highest one: 6 % + 2 %.
        Odobrenija("SpecFormaPecSpecRabatKomint = 'D', DenaMaxRabPlakOdOrg = 'D'", New Date(2027, 9, 15))
        ' 3 % within 7 days, the client's 2 % within 20: F-903 paid after 15 days takes 2 %.
        Odobrenija("OdobrDenaMalRabat = 20, OdobrDenaGolemRabat = 7, ProcOdob = 3", New Date(2027, 9, 25))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_GenOdobrenija_RabatOdKomint ", Log)
        Assert.Contains("EXEC sp_GenOdobrenija_Dva_Rabati ", Log)
        Assert.Contains("EXEC sp_GenOdobrenija_Dva_RabatiSP @ProcOdob=3, @DenoviOdob1=7, @DenoviOdobMal=20", Log)
        Assert.Contains("@Sifra_Kup='009001', @Dolzi=-71, @Pobaruva=0", Log)
        Assert.Contains("@Sifra_Kup='009001', @Dolzi=-94, @Pobaruva=0", Log)
        Assert.Contains("@Sifra_Kup='009001', @Dolzi=-24, @Pobaruva=0", Log)
    End Sub

    <Fact>
    Public Sub OtvoranjeNaAvtomatskiKniziranDokument()
        ' a-otvkniz with Konfig daliavtkont 'D' on receipt 90/20/4: its 100 comes off the goods' summary posting
        ' (50 of receipt 5 stay), its VAT and its financial document's supplier posting go, and the receipt is
        ' out of the journal.
        Dim Poraka As String = Nothing, Stavki As String = Nothing, Ostanati As String = Nothing
        Izvrsi("UPDATE Konfig SET daliavtkont = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrOtvKniz)(Poraki, SqlStandIn.Meni("a-otvkniz"),
                Sub(e)
                    Vnesi(e, "txtOrgEd", "90")
                    Vnesi(e, "txtSifDok", "20")
                    Vnesi(e, "txtBrDokOd", "4")
                    Klikni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                    Stavki = Procitaj("SELECT group_concat(r, ', ') FROM (SELECT Kto_Anal || ' ' || (Dolzi + 0) || '/' || (Pobaruva + 0) || ' ' || KolkuVrski AS r FROM GStav WHERE Sifra_Nal = 10 AND Broj_Nal = 901 ORDER BY RbrNalog)")
                    Ostanati = Procitaj("SELECT COUNT(*) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID WHERE g.Broj_Nal = 901") & " " &
                        Procitaj("SELECT COUNT(*) FROM ANFINDOK WHERE Sifra_OE = 90 AND Sifra_Dok = 20") & " " &
                        Procitaj("SELECT COUNT(*) FROM Dokr WHERE Sifra_oe = 90 AND Sifra_dok = 20 AND Broj_dok = 4 AND Broj_nal IS NULL")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET daliavtkont = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("Otvoren 90-20/4", Poraka)
        Assert.Equal("6600 50/0 1", Stavki)
        Assert.Equal("1 0 1", Ostanati)
        Assert.Contains("EXEC sp_PodigniFAvtVrski_AnID @AnID=", Sql.Log())
        Assert.Contains("EXEC sp_UpdGStavOtvKniz @GstID=", Sql.Log())
    End Sub

    <Fact>
    Public Sub KnizenjeSoKontoPoGrupaNaArtikli()
        ' a-azurdok with Konfig daliavtkont 'D', Pos_Kto_Grupa_Dali 'D' and Pos_Kto_Grupa 6600: receipt 90/20/6's
        ' goods are posted on 6600 with the suffix of its oil's group 001 (the VAT and the supplier as they are).
        Dim Poraka As String = Nothing, Zapisi As String = Nothing
        Izvrsi("UPDATE Konfig SET daliavtkont = 'D', Pos_Kto_Grupa_Dali = 'D', Pos_Kto_Grupa = '6600'")
        Try
            Sql.VoEkran(Of WTrgP.obrKniz)(Poraki, SqlStandIn.Meni("a-azurdok"),
                Sub(e)
                    Vnesi(e, "txtOrgEd", "90")
                    Vnesi(e, "txtSifDok", "20")
                    Vnesi(e, "txtBrDokOd", "6")
                    VnesiDatum(e, "txtDatOd", New Date(2027, 12, 1))
                    VnesiDatum(e, "txtDatDo", New Date(2027, 12, 31))
                    Klikni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                    Zapisi = Procitaj("SELECT group_concat(r, ' ') FROM (SELECT g.Kto_Anal || ':' || (v.Dolzi + 0) || '/' || (v.Pobaruva + 0) AS r FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID " &
                                      "WHERE v.DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = 90 AND Sifra_dok = 20 AND Broj_dok = 6) ORDER BY v.RbrNalog)")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET daliavtkont = NULL, Pos_Kto_Grupa_Dali = NULL, Pos_Kto_Grupa = NULL")
        End Try
        Assert.StartsWith("A`urirano za dokument 90/20 - 1 dokumenti vo nalog 10/", Poraka)
        Assert.Equal("6600001:100/0 1300:18/0 2200:0/118", Zapisi)
        Assert.Contains("EXEC sp_Odredi_Kto_Grupa @Sifra_Oe='90', @Sifra_Dok=20, @Broj_Dok='6'", Sql.Log())
    End Sub

    <Fact>
    Public Sub UvozNaStavkiVoDokumentOdExcel()
        ' a-matdok with Konfig Import_Dok 'D': a new invoice of unit 90 takes its items from an Excel file
        ' through import "nargen" (heading row; tea 5 at 45 with 10 %, honey 2 at 220; a blank row ends it)
        ' and is saved with them for client 009001; the file goes to the Log folder beside it.
        Dim Papka As String = IO.Path.Combine(IO.Path.GetTempPath(), "obr-import-" & Sql.Port)
        Dim Fajl As String = IO.Path.Combine(Papka, "naracka.xlsx")
        IO.Directory.CreateDirectory(Papka)
        Dim Kniga As Excel.Workbook = New Excel.ApplicationClass().Workbooks.Add()
        Dim List As Excel.Worksheet = Kniga.Worksheets(1)
        Dim Redovi As Object()() = {New Object() {"Sifra", "Kolicina", "Cena", "Rabat"},
                                    New Object() {"900001", 5, 45, 10},
                                    New Object() {"900002", 2, 220, 0},
                                    New Object() {"", "", "", ""},
                                    New Object() {"900001", 9, 1, 0}}
        For r As Integer = 0 To Redovi.Length - 1
            For k As Integer = 0 To 3
                List.Cells(r + 1, k + 1).Value = Redovi(r)(k)
            Next
        Next
        List.SaveAs(Fajl)
        Kniga.Close()
        Dim Broj As String = Nothing, Stavki As String = Nothing
        Izvrsi("UPDATE Konfig SET Import_Dok = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrImpTxtKalk)(Poraki,
                Sub()
                    SqlStandIn.Meni("a-matdok")()
                    Dim d As Form = Application.OpenForms.OfType(Of WTrgP.MaskDokr)().Single()
                    SqlStandIn.Kontrola(d, "txtSifra_oe").Focus()
                    For Each v As String In {"90", "10", Nothing}
                        If v IsNot Nothing Then Aktivna(d).Text = v
                        d.SelectNextControl(Aktivna(d), True, True, True, True)
                        Application.DoEvents()
                    Next
                    Broj = SqlStandIn.Kontrola(d, "txtBroj_dok").Text
                    Klikni(d, "cmdImport")
                    ' The import takes the items and leaves the client to be typed.
                    Vnesi(d, "txtSifra_kup", "009001")
                    Klikni(d, "cmdPotv")
                    Stavki = Procitaj("SELECT group_concat(r, ', ') FROM (SELECT Sifra_Art || ' ' || (Kolic + 0) || ' ' || (DokCena + 0) || ' ' || (Uces + 0) AS r FROM Stavr WHERE Sifra_OE = 90 AND Sifra_Dok = '10' AND Broj_Dok = " & Broj & " ORDER BY RBr)")
                End Sub,
                Sub(u)
                    Vnesi(u, "txtPatekaExcel", Fajl)
                    Klikni(u, "cmdOdnadvor")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET Import_Dok = NULL")
        End Try
        Dim VoLog As Boolean = IO.File.Exists(IO.Path.Combine(Papka, "Log", "naracka.xlsx"))
        IO.Directory.Delete(Papka, True)
        Assert.Empty(Poraki)
        Assert.Equal("900001 5 45 10, 900002 2 220 0", Stavki)
        Assert.True(VoLog)
        Assert.Contains("EXEC sp_import_vrednosti @ImeImp='nargen', @RbrZapis=2, @TokenStamp=", Sql.Log())
    End Sub

    <Fact>
    Public Sub ObrabotkaNaPopisPoBojaIVelicina()
        ' a-rpopis with Konfig daliboivel 'D' (stock by colour and size, always on a day): unit 90's count of
        ' 1.12.2027 found 14 l of oil against the 15 in stock that day; the items keep no colour or size.
        Dim Poraka As String = Nothing, Redovi As String = Nothing
        Izvrsi("UPDATE Konfig SET daliboivel = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.ObrKnizPopis)(Poraki, SqlStandIn.Meni("a-rpopis"),
                Sub(e)
                    Vnesi(e, "txtSifOE", "90")
                    VnesiDatum(e, "txtDatum", New Date(2027, 12, 1))
                    VnesiDatum(e, "txtDatSost", New Date(2027, 12, 1))
                    Klikni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                    Redovi = Procitaj("SELECT group_concat(Sifra_art || ' ' || (Popis + 0) || '/' || (KnigSost + 0) || ' [' || IFNULL(Sifra_Boja, '') || IFNULL(Sifra_Velic, '') || ']', ', ') FROM RPopis WHERE IDPopis = 91")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET daliboivel = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("Uspesno", Poraka)
        Assert.Equal("900031 14/15 []", Redovi)
        Assert.Contains("EXEC sp_Citaj_ZalihaPelveLin @Sifra_OE=90, @Celosen='N'", Sql.Log())
    End Sub

End Class
