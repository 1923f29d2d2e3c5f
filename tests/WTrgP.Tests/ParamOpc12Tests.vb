Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param12.sql's (unit 29, plant GR29, July 2031).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc12Tests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Labeli = Printer
    End Sub

    ''' <summary>Types Tekst into a field (a date into a date field) and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        If TypeOf Pole Is WTrgP.DatumTextBox Then CType(Pole, WTrgP.DatumTextBox).Value = Date.Parse(Tekst) Else Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Ime As String, ByVal Vklucen As Boolean)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the viewer it opened: the given columns of each row
    ''' joined by blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal ParamArray Koloni As String()) As String()
        Stikliraj(Ekran, "btnPreview", True)
        Pritisni(Ekran, "cmdPrikazi")
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Redovi As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>As Prikazi, through Ekran: the grid window's rows.</summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Stikliraj(Forma, "btnEkran", True)
        Pritisni(Forma, "cmdPrikazi")
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ' a-rand_GR: plant GR29's article list holds the bread 029001 its unit made, not the other
    ' plants' products with a recipe (003001).
    <Fact>
    Public Sub RandmanArtikliNaPogonot()
        Dim Artikli As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRandGR)(Poraki, SqlStandIn.Meni("a-rand_GR"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "GR29")
                Dim l = CType(SqlStandIn.Kontrola(p, "lstArt"), CheckedListBox)
                Artikli = l.Items.Cast(Of WTrgP.ArrListBox)().Select(Function(a) a.getKod.Trim()).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"029001"}, Artikli)
    End Sub

    ' a-kart_amboe, unit 29's crates 029009 in July 2031: 4 out on their own; "polna ambalaza" adds
    ' the 2 crates the 24 juices went out in.
    <Fact>
    Public Sub KarticaNaAmbalazaSoPolnaAmbalaza()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPreglAmb)(Poraki, SqlStandIn.Meni("a-kart_amboe"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "29") : Vnesi(p, "txtAmb", "029009")
                Vnesi(p, "txtOd", "2031-07-01") : Vnesi(p, "txtDo", "2031-07-31")
                Bez = Prikazi(p, "Broj_Dok", "Zadolz")
                Stikliraj(p, "chVklAmbOdDok", True)
                So = Prikazi(p, "Broj_Dok", "Zadolz")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"2901 4"}, Bez)
        Assert.Equal({"2901 4", "2901 2"}, So)
    End Sub

    ' a-kart_orged, unit 29 in July 2031: with the transfers (ticked as the screen opens) the
    ' invoice, the transfer 941, the consignment and the two financial invoices; without them the
    ' transfer is left out.
    <Fact>
    Public Sub KarticaNaOrgEdBezPrenosnici()
        Dim So As String() = Nothing, Bez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartOrgEd)(Poraki, SqlStandIn.Meni("a-kart_orged"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "29")
                Vnesi(p, "txtOd", "2031-07-01") : Vnesi(p, "txtDo", "2031-07-31")
                So = Prikazi(p, "sifra_dok", "dolzi", "pobaruva")
                Stikliraj(p, "chVklPren", False)
                Bez = Prikazi(p, "sifra_dok", "dolzi", "pobaruva")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"10 100 0", "941 0 40", "148 200 0", "801 300 0", "802 0 120"}, So)
        Assert.Equal({"10 100 0", "148 200 0", "801 300 0", "802 0 120"}, Bez)
    End Sub

    ' a-kartart_altkol with prices, meat 029004 in plant GR29 (unit 29): 100 a kg with its 18 % tax (ticked as
    ' the screen opens) 118, the 50 kg 5900; without tax 100 and 5000.
    <Fact>
    Public Sub KarticaVoParcinjaCenaSoIBezDanok()
        Dim So As String() = Nothing, Bez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMeso)(Poraki, SqlStandIn.Meni("a-kartart_altkol"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "GR29") : Vnesi(p, "txtArtOd", "029004")
                Vnesi(p, "txtOd", "2031-07-01") : Vnesi(p, "txtDo", "2031-07-31")
                Stikliraj(p, "chPrikCena", True)
                So = Ekran(p, "Sifra_Art", "VlKgr", "Cena", "Iznos")
                Stikliraj(p, "chDanok", False)
                Bez = Ekran(p, "Sifra_Art", "VlKgr", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"029004 50 118 5900"}, So)
        Assert.Equal({"029004 50 100 5000"}, Bez)
    End Sub

    ' a-kart_kons, wine 029005 at client 002901: 10 bottles at 20, with its 18 % tax (ticked as the
    ' screen opens) 23.6 and 236; without tax 20 and 200.
    <Fact>
    Public Sub KonsignacijaCenaSoIBezDanok()
        Dim So As String() = Nothing, Bez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSostKons)(Poraki, SqlStandIn.Meni("a-kart_kons"),
            Sub(p)
                Vnesi(p, "txtArt", "029005") : Vnesi(p, "txtSifraOd", "002901")
                Vnesi(p, "txtOd", "2031-07-01") : Vnesi(p, "txtDo", "2031-07-31")
                So = Prikazi(p, "Sifra_Art", "Vlez", "Cena", "VlVred")
                Stikliraj(p, "chDanok", False)
                Bez = Prikazi(p, "Sifra_Art", "Vlez", "Cena", "VlVred")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"029005 10 23.6 236"}, So)
        Assert.Equal({"029005 10 20 200"}, Bez)
    End Sub

    ' a-rpopis against the current stock of unit 29: count 2901 at the catalogue's purchase price
    ' (25, not the wholesale 40), count 2902 at the average purchase price of the receipts (10 at
    ' 30 and 10 at 36: 33).
    <Fact>
    Public Sub PopisPoNabavnaCena()
        Dim Tekst As New List(Of String)
        For Each Izbor As String() In {New String() {"2031-07-30", "btnNabCKatArt"}, New String() {"2031-07-31", "btnTekProsNabC"}}
            Sql.VoEkran(Of WTrgP.ObrKnizPopis)(Poraki, SqlStandIn.Meni("a-rpopis"),
                Sub(o)
                    Vnesi(o, "txtSifOE", "29")
                    Vnesi(o, "txtDatum", Izbor(0))
                    Stikliraj(o, "btnTekZal", True)
                    Stikliraj(o, Izbor(1), True)
                    Pritisni(o, "cmdObrabotka")
                    Tekst.Add(SqlStandIn.Kontrola(o, "TekstPoraki").Text.Trim())
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"Uspesno", "Uspesno"}, Tekst)
        Assert.Contains("EXEC SP_ZacuvajRPopis @IDPopis=2901, @Sifra_art='029006', @Popis=18, @KnigSost=20, @Cena=25", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajRPopis @IDPopis=2902, @Sifra_art='029006', @Popis=18, @KnigSost=20, @Cena=33", Sql.Log())
    End Sub

    ' a-kartkup for 002902 "also as supplier" on account 1200 with the supplier's account 2200 in July
    ' 2031: its invoice F-2901 and the supplier's D-2902; "kontra" on the second account leaves D-2902 out;
    ' from 13.7 on, both make the opening balance.
    <Fact>
    Public Sub KarticaKupuvacIDobavuvacNaDvaKonta()
        Dim Dvete As String() = Nothing, Kontra As String() = Nothing, Zaglavie As String = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartIOS)(Poraki, SqlStandIn.Meni("a-kartkup"),
            Sub(p)
                Vnesi(p, "txtKomint", "002902")
                Vnesi(p, "txtOd", "2031-07-01") : Vnesi(p, "txtDo", "2031-07-31")
                Stikliraj(p, "chKupDob", True)
                Vnesi(p, "txtKto", "1200") : Vnesi(p, "txtKtoKontra", "2200")
                Dvete = Prikazi(p, "brojdok", "dolzi", "pobaruva")
                Stikliraj(p, "chKFKtoKontra", True)
                Kontra = Prikazi(p, "brojdok", "dolzi", "pobaruva")
                ' From 13.7 on, both documents are the opening balance the preview's header shows.
                Stikliraj(p, "chKFKtoKontra", False)
                Vnesi(p, "txtOd", "2031-07-13")
                Stikliraj(p, "btnPreview", True)
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Zaglavie = String.Join(vbLf, Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of Label)().Select(Function(l) l.Text))
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"F-2901 300 0", "D-2902 0 120"}, Dvete)
        Assert.Equal({"F-2901 300 0"}, Kontra)
        Assert.Contains("  Dolzi = 300.00" & vbLf, Zaglavie.Replace(vbCrLf, vbLf))
        Assert.Contains("  Pobaruva = 120.00" & vbLf, Zaglavie.Replace(vbCrLf, vbLf))
    End Sub

    ''' <summary>Sets Konfig's Pole to Vrednost through a-konfigizm.</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Vrednost As String)
        Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
            Sub(e)
                Vnesi(e, "txtPole", Pole) : Vnesi(e, "txtGolemina", "1") : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                Pritisni(e, "cmdObrabotka")
            End Sub)
    End Sub

    ' a-azurdok with Konfig likvid_mag D: of unit 29's receipts 20/2905 and 20/2906 only the
    ' liquidated 2905 is posted.
    <Fact>
    Public Sub AzuriranjeSamoLikvidirani()
        Dim Poraka As String = Nothing
        Konfig("likvid_mag", "D")
        Try
            Sql.VoEkran(Of WTrgP.obrKniz)(Poraki, SqlStandIn.Meni("a-azurdok"),
                Sub(e)
                    Vnesi(e, "txtOrgEd", "29") : Vnesi(e, "txtSifDok", "20")
                    Vnesi(e, "txtBrDokOd", "2905") : Vnesi(e, "txtBrDokDo", "2906")
                    Vnesi(e, "txtDatOd", "2031-07-01") : Vnesi(e, "txtDatDo", "2031-07-31")
                    Pritisni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                End Sub)
        Finally
            Konfig("likvid_mag", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.StartsWith("A`urirano za dokument 29/20 - 1 dokumenti vo nalog", Poraka)
    End Sub

    ' a-azurdok with Konfig likvid_mag D and AzSamoTipDokLikv naming another type (21): the
    ' receipts still post only when liquidated, so the unliquidated 2906 is not posted.
    <Fact>
    Public Sub AzuriranjeSamoLikvidiraniSoDrugTipVoAzSamoTipDokLikv()
        Dim Poraka As String = Nothing
        Konfig("likvid_mag", "D") : Konfig("AzSamoTipDokLikv", "21")
        Try
            Sql.VoEkran(Of WTrgP.obrKniz)(Poraki, SqlStandIn.Meni("a-azurdok"),
                Sub(e)
                    Vnesi(e, "txtOrgEd", "29") : Vnesi(e, "txtSifDok", "20")
                    Vnesi(e, "txtBrDokOd", "2906") : Vnesi(e, "txtBrDokDo", "2906")
                    Vnesi(e, "txtDatOd", "2031-07-01") : Vnesi(e, "txtDatDo", "2031-07-31")
                    Pritisni(e, "cmdObrabotka")
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                End Sub)
        Finally
            Konfig("likvid_mag", "N") : Konfig("AzSamoTipDokLikv", "")
        End Try
        Assert.Empty(Poraki)
        Assert.StartsWith("NE SE A@URIRA NI EDEN DOKUMENT ZA Org.29", Poraka)
    End Sub

    ' a-etik-rok-lot in English script (optEng): the GS1 label of coffee 029007's box carries the
    ' article's alternative name, "Ground coffee 29", not "Kafe 29 mleano".
    <Fact>
    Public Sub GS1EtiketaSoAlternativnoIme()
        Dim Pred As String() = IO.Directory.GetFiles(Labeli.Spool, "d*")
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim p As Form = CType(WTrgP.MeniAktSite.MeniAkt("a-etik-rok-lot", "", "", "", Nothing, Nothing), Form)
                Vnesi(p, "txtArtOd", "029007") : Vnesi(p, "txtKatPak", "1") : Vnesi(p, "txtKolic", "1")
                Stikliraj(p, "optEng", True)
                CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                Pritisni(p, "cmdPrikazi")
                Pritisni(p, "cmdKraj")
            End Sub,
            Sub(d) If TypeOf d IsNot WTrgP.MeniKvadr Then Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d)))
        Dim Novi As String() = IO.Directory.GetFiles(Labeli.Spool, "d*").Except(Pred).ToArray()
        Assert.Empty(Poraki)
        Assert.Single(Novi)
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Novi(0)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Strana As String = Gs.StandardOutput.ReadToEnd()
        Gs.WaitForExit()
        Assert.Equal("Ground coffee 29", Strana.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).First().Trim())
    End Sub
End Class
