Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Prices and conditions per client (issue 23): a client's price list typed into a-vnes_cenpokomint
''' is stored, found again on reopening and then gives a document's price for that client.
''' </summary>
<Collection("WTrgP")>
Public Class UsloviTests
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

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub CenovnikNaKomintentSeZacuvuvaIJaDavaCenataVoDokument()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Cena As Decimal, Rabat As Decimal
        Sql.VoEkran(Of WTrgP.MaskCenovnik)(Poraki, SqlStandIn.Meni("a-vnes_cenpokomint"),
            Sub(m)
                Vnesi(m, "txtKom", "000001")
                Pred = Redovi(m, "lstStavki", "art", "cena", "pop")
                VnesiRed(m, "lstStavki", 2, {"art", "cena", "pop"}, {"txtArt", "txtCena", "txtPopust"}, {"001001", "50", "3"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtKom", "000001")
                Posle = Redovi(m, "lstStavki", "art", "cena", "pop")
                ' The price a document's line gets for this client (MaskDokrStavki, MaskNarStavki).
                Cena = WTrgP.UnvMater.CenaTendNajdi("001001", "000001", Date.Today, Rabat, False, "", "")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001002|58|2"}, Pred.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        Assert.Equal({"001001|50|3", "001002|58|2"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        Assert.Equal(50D, Cena)
        Assert.Equal(3D, Rabat)
        Assert.Contains("EXEC SP_ZacuvajCenovnik @Sifra_Kup='000001', @Sifra_art='001001'", Sql.Log())
    End Sub

    ''' <summary>Runs a review screen on the grid ("Ekran") with the fields typed in order: its report's rows, the columns joined.</summary>
    Private Function Pregled(Of T As Form)(ByVal Otvori As Action, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, Otvori,
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "").Replace(",0000", "")))).
                    Where(Function(r) r.Trim() <> "").ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaCenovniciGoPrikazuvaCenovnikotNaKomintentot()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenPoKomint)(SqlStandIn.Meni("a-preg_cenpokomint"), {"txtKom", "txtArtOd"}, {"000001", "001002"}, "Sifra_Kup", "Sifra_art", "Cena", "Popust", "KatCena")
        Assert.Empty(Poraki)
        ' From sugar on: the seeded 58 against the catalogue's 60 (other tests add other articles).
        Assert.Equal("000001 001002 58 2 60", Redovi(0))
        Assert.Contains("EXEC sp_PreglCenovnik @KojCenovnik=NULL, @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaCenovniciPoKomintenti()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCenPoKomint)(SqlStandIn.Meni("a-spec_cenpokomint"), {"txtKom", "txtKomDo"}, {"000001", "000001"}, "Sifra_Kup", "ImeKup", "Sifra_art", "Cena")
        Assert.Empty(Poraki)
        Assert.Contains("000001 Kupuvac 001002 58", Redovi)
        Assert.Contains("EXEC sp_PreglKupPoCenovnik @KojCenovnik=NULL, @Sifra_Kup_Od='000001', @Sifra_Kup_Do='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub LimitiPoDiviziiSeZacuvuvaatAkoNeJaNadminuvaatLimitotNaKomintentot()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        ' The program's own messages (MsgOpst) are read as they come up, the screen is run inside.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-komlimitdiv", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra_Kup", "000071")
                Pred = Redovi(m, "lstStavki", "div", "iznos")
                ' 6000 + 5000 is more than the client's limit of 10000: the program says so and saves nothing.
                VnesiRed(m, "lstStavki", 2, {"div", "iznos"}, {"txtSifra_Div", "txtIznos"}, {"72", "5000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                VnesiRed(m, "lstStavki", 2, {"iznos"}, {"txtIznos"}, {"4000"})
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Kup", "000071")
                Posle = Redovi(m, "lstStavki", "div", "ImeDiv", "iznos")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({"71|6000"}, Pred.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Single(Poraka)
        Assert.StartsWith("Zbirlimiti 10000", Poraka(0))
        Assert.Equal({"71|Prodazba Sever|6000", "72|Prodazba Jug|4000"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKomlimitDiv @Sifra_Kup='000071', @Sifra_Div=72")))
        Assert.Contains("EXEC sp_ZacuvajKomLimitDivArh @Sifra_Kup='000071', @Sifra_Div=72, @Iznos=4000, @Kod='I'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaLimitiPoDivizii()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglKomLimitDiv)(SqlStandIn.Meni("a-preglkomlimitdiv"), {"txtSifra_Kup", "txtDivizija"}, {"000071", "71"}, "Sifra_Kup", "Limit_Dolzi", "ImeDiv", "Iznos")
        Assert.Empty(Poraki)
        Assert.Equal("000071 10000 Prodazba Sever 6000", Redovi(0))
        Assert.Contains("EXEC sp_ListKomLimitDiv @Sifra_kup='000071', @Sifra_Div=71", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaPromeniNaLimitite()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglKomLimitDivArh)(SqlStandIn.Meni("a-preglkomlimitdivarh"), {"txtSifra_Kup"}, {"000071"}, "Sifra_Kup", "Sifra_Div", "Iznos", "Kod")
        Assert.Empty(Poraki)
        Assert.Equal("000071 71 6000 V", Redovi(0))
        Assert.Contains("EXEC sp_ListKomLimitDivArh @Sifra_kup='000071'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromenaNaMagCeniGiPresmetuvaIzlezniteStavkiOdPriemite()
        Dim Poraka As String = "", MagCena As Object = Nothing
        Sql.VoEkran(Of WTrgP.ObrSmeniMagCena)(Poraki, SqlStandIn.Meni("a-prommagcena"),
            Sub(e)
                Vnesi(e, "txtSifOE", "1")
                For Each Pole As String In {"txtDatOd", "txtDatDo"}
                    Dim k As DateTimePicker = CType(SqlStandIn.Kontrola(e, Pole), DateTimePicker)
                    k.Focus()
                    k.Value = New Date(2026, 12, 1)
                    e.SelectNextControl(k, True, True, True, True)
                Next
                Vnesi(e, "txtArtOd", "001001")
                Vnesi(e, "txtArtDo", "001001")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' The flour invoice of 12-01 as the stock reports read it.
                Using k As New System.Data.SqlClient.SqlCommand("SELECT MagCena FROM Stavr WHERE Sifra_Dok = 'FAK' AND Broj_Dok = 17", CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), System.Data.SqlClient.SqlConnection))
                    MagCena = k.ExecuteScalar()
                End Using
            End Sub)
        Assert.Empty(Poraki)
        Assert.DoesNotContain("Greska", Poraka)
        ' The receipts of 100 at 38.5 and 50 at 39 before it.
        Assert.Equal(38.6667D, Math.Round(Convert.ToDecimal(MagCena), 4))
        Assert.Contains("EXEC sp_SmeniMagCena @Sifra_OE='1', @Sifra_Dok=NULL, @Broj_Dok=NULL, @Datum_Dok='2026-12-01", Sql.Log())
    End Sub

    <Fact>
    Public Sub DogovorenCenovnikSeZacuvuvaIPovtornoOtvora()
        Dim Zaglavie As String = "", Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCenovnikDog)(Poraki, SqlStandIn.Meni("a-vnes_cenpokomint_dog"),
            Sub(m)
                Vnesi(m, "txtDogBr", "D-26/1")
                Vnesi(m, "txtKom", "000001")
                VnesiRed(m, "lstStavki", 1, {"art", "cena", "kolic"}, {"txtArt", "txtCena", "txtKolic"}, {"002001", "72", "500"})
                Vnesi(m, "txtTip_Cenovnik", "I")
                Vnesi(m, "txtRok_Dosp", "30")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtDogBr", "D-26/1")
                Vnesi(m, "txtKom", "000001")
                Zaglavie = SqlStandIn.Kontrola(m, "txtTip_Cenovnik").Text & "|" & SqlStandIn.Kontrola(m, "txtRok_Dosp").Text
                Posle = Redovi(m, "lstStavki", "art", "imeart", "cena", "kolic")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("I|30", Zaglavie)
        Assert.Equal({"002001|Sok portokal 1l|72|500"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC SP_ZacuvajCenDogSta @Sifra_Kup='000001', @TipKup='ALL', @DogBr='D-26/1', @Rbr=0, @Sifra_art='002001', @Cena=72", Sql.Log())
    End Sub

    ''' <summary>The contract price lists' reviews with "all dates" ticked: client, contract and the review's columns.</summary>
    Private Function PregledDogovor(ByVal Kod As String, ParamArray Koloni As String()) As String()
        Return Pregled(Of WTrgP.PodgCenDog)(Sub()
                                                 Dim p As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                 CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                                             End Sub, {"txtKom", "txtDogBr"}, {"000001", "D-26/0"}, Koloni)
    End Function

    <Fact>
    Public Sub SpecifikacijaNaDogovoreniCenovnici()
        Dim Redovi As String() = PregledDogovor("a-spec_cenpokomint_dog", "DogBr", "Sifra_Kup", "Rok_Dosp", "BrArtikli")
        Assert.Empty(Poraki)
        Assert.Equal({"D-26/0 000001 30 1"}, Redovi)
        Assert.Contains("EXEC sp_SpecCenDog @Sifra_Kup='000001', @TipKup=NULL, @TipCenovnik=NULL, @Aktiven='D', @DogBr='D-26/0'", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalizaNaDogovoreniCenovniciSoRealizacija()
        ' Nothing went out to the buyer under the contract yet: realised 0.
        Dim Redovi As String() = PregledDogovor("a-preg_cenpokomint_dog", "DogBr", "Sifra_Art", "Cena", "Kolic_Dog", "Realizirano")
        Assert.Empty(Poraki)
        Assert.Equal({"D-26/0 002001 73 1000 0"}, Redovi)
        Assert.Contains("EXEC sp_SpecCenDogSta @Sifra_Kup='000001'", Sql.Log())
    End Sub
End Class
