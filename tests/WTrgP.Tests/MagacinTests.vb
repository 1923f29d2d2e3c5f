Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The warehouse (WHM) as its keeper sets it up under a-whmmagdef: the sections of a unit
''' (a-sekkonf) and its storage locations (a-lokkonf) are typed into their grids, each row stored as
''' the cursor leaves it and found again on reopening, and listed by a-prsekmag / a-prlokacmag.
''' </summary>
<Collection("WTrgP")>
Public Class MagacinTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types the unit code into the header field and leaves it, which loads the unit's grid.</summary>
    Private Shared Sub VnesiOrgEd(ByVal Ekran As Form, ByVal Sifra As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, "txtOrgEd")
        Pole.Focus()
        Pole.Text = Sifra
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, "lstSostav"), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, "lstSostav"), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub SekcijaSeVnesuvaVoMrezataIOstanuvaPoPovtornoOtvoranje()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskWhmSekcii)(Poraki, SqlStandIn.Meni("a-sekkonf"),
            Sub(m)
                VnesiOrgEd(m, "1")
                Pred = Redovi(m, "id", "ime")
                VnesiRed(m, 3, {"id", "ime", "barkod"}, {"txtSolsalixID", "txtSolsalixIme", "txtSolsalixBarkod"}, {"C", "Regal C", "2000000000035"})
                VnesiOrgEd(m, "1")
                Posle = Redovi(m, "id", "ime", "barkod")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"A|Regal A", "B|Regal B"}, Pred)
        Assert.Equal({"A|Regal A|2000000000011", "B|Regal B|2000000000028", "C|Regal C|2000000000035"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajWhmSekcijaSta @Sifra_Oe='1', @Solsalix_ID='C', @Solsalix_Ime='Regal C'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SekcijaSoSmenetIDNeOstanuvaPodStariotID()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskWhmSekcii)(Poraki, SqlStandIn.Meni("a-sekkonf"),
            Sub(m)
                VnesiOrgEd(m, "41")
                ' In the empty row after unit 41's shelf M, section E is stored, then its ID is
                ' changed to F in the same row.
                Dim Red As Integer = Redovi(m, "id").Length + 1
                VnesiRed(m, Red, {"id", "ime", "barkod"}, {"txtSolsalixID", "txtSolsalixIme", "txtSolsalixBarkod"}, {"E", "Regal E", "2000000000053"})
                VnesiRed(m, Red, {"id", "ime"}, {"txtSolsalixID", "txtSolsalixIme"}, {"F", "Regal E"})
                VnesiOrgEd(m, "41")
                Posle = Redovi(m, "id", "ime")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("F|Regal E", Posle)
        Assert.DoesNotContain("E|Regal E", Posle)
        Assert.Contains("EXEC sp_BrisiWhmSekcija @Sifra_Oe='41', @Solsalix_ID='E'", Sql.Log())
    End Sub

    <Fact>
    Public Sub LokacijaBezBarkodNeSeZacuvuvaSoBarkodSeZacuvuva()
        Dim Posle As String() = Nothing, Poraka As New List(Of String)
        ' The program's own messages (MsgOpst) are read as they come up, the screen is run inside.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-lokkonf", "", "", "", Nothing, Nothing)
                VnesiOrgEd(m, "1")
                Dim Polinja As String() = {"txtLokacID", "txtLokacIme", "txtSolsalixId", "txtLokacBarkod"}
                VnesiRed(m, 3, {"lokcid", "ime", "sekcid", "barkod"}, Polinja, {"B-01", "Regal B polica 1", "B", ""})
                VnesiRed(m, 3, {"lokcid", "ime", "sekcid", "barkod"}, Polinja, {"B-01", "Regal B polica 1", "B", "2100000000033"})
                VnesiOrgEd(m, "1")
                Posle = Redovi(m, "lokcid", "ime", "barkod", "sekcid")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        ' The first try stays in its row with the program's message and stores nothing.
        Assert.Empty(Poraki)
        Assert.Equal({"Vn bar kod"}, Poraka)
        Assert.Equal({"A-01|Regal A polica 1|2100000000019|A", "A-02|Regal A polica 2|2100000000026|A", "B-01|Regal B polica 1|2100000000033|B"}, Posle)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_ZacuvajWhmLokacijaSta")))
    End Sub
    ''' <summary>
    ''' Opens the grid of unit 1 (a-sekkonf / a-lokkonf), types D in the edit column of the first row
    ''' and leaves the cell: the detail editor comes up as a dialog, where the new barcode and
    ''' description are typed and saved (cmdPotv, focused first as a click does) and the dialog is
    ''' closed. Returns the grid's rows after reloading the unit.
    ''' </summary>
    Private Function UrediPrvRed(Of T As Form)(ByVal Kod As String, ByVal Kolona As String, ByVal Barkod As String, ParamArray Koloni As String()) As String()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of T)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                VnesiOrgEd(m, "1")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(1, "edit")
                SqlStandIn.Kontrola(m, "txtEdit").Text = "D"
                Lista.OdiNaRedicaKolona(1, Kolona)
                VnesiOrgEd(m, "1")
                Posle = Redovi(m, Koloni)
                m.Close()
            End Sub,
            Sub(d)
                Vnesi(d, If(Kod = "a-sekkonf", "txtSolsalixBarkod", "txtLokacBarkod"), Barkod)
                Vnesi(d, If(Kod = "a-sekkonf", "txtSolsalixOpis", "txtLokacOpis"), "Ladilnik")
                d.ActiveControl = SqlStandIn.Kontrola(d, "cmdPotv")
                CType(SqlStandIn.Kontrola(d, "cmdPotv"), Button).PerformClick()
            End Sub)
        Return Posle
    End Function

    <Fact>
    Public Sub SekcijaSeUreduvaVoDetalniotEkran()
        Dim Redovi As String() = UrediPrvRed(Of WTrgP.MaskWhmSekcija)("a-sekkonf", "id", "2000000000097", "id", "ime", "barkod")
        ' The editor stores the section, closes, and its barcode goes back into the grid's row.
        Assert.Empty(Poraki)
        Assert.Contains("A|Regal A|2000000000097", Redovi)
        Assert.Contains("EXEC sp_IzmeniWhmSekcija @Sifra_Oe='1', @Solsalix_ID='A', @Solsalix_Ime='Regal A', @Solsalix_BarKod='2000000000097', @Solsalix_Opis='Ladilnik'", Sql.Log())
    End Sub

    <Fact>
    Public Sub LokacijaSeUreduvaVoDetalniotEkran()
        Dim Redovi As String() = UrediPrvRed(Of WTrgP.MaskWhmLokacija)("a-lokkonf", "lokcid", "2100000000095", "lokcid", "barkod", "sekcid")
        Assert.Empty(Poraki)
        Assert.Contains("A-01|2100000000095|A", Redovi)
        Assert.Contains("@Lokac_Opis='Ladilnik'", Sql.Log())
    End Sub

    ''' <summary>Runs a review screen on the grid ("Ekran") with the fields typed in order (a check box ticked by "D"): its report's rows, the columns joined.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    If TypeOf Pole Is CheckBox Then
                        CType(Pole, CheckBox).Checked = (Vrednosti(i) = "D")
                        Continue For
                    End If
                    Pole.Focus()
                    Pole.Text = Vrednosti(i)
                    p.SelectNextControl(Pole, True, True, True, True)
                Next
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaSekciiGiBroiLokaciite()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWhmSekcii)("a-prsekmag", {"txtOrgEd"}, {"1"}, "Solsalix_ID", "Solsalix_Ime", "BrLokacii")
        Assert.Empty(Poraki)
        ' Section A's two locations, counted; other tests of the class add to the other sections.
        Assert.Contains("A Regal A 2", Redovi)
        Assert.Contains("EXEC sp_Pregl_WhmSekcii @Sifra_Oe='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaLokaciiNaEdnaSekcija()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWhmSekcii)("a-prlokacmag", {"txtOrgEd", "txtSolsalixID"}, {"1", "A"}, "Lokac_ID", "Solsalix_Ime")
        Assert.Empty(Poraki)
        Assert.Equal({"A-01 Regal A", "A-02 Regal A"}, Redovi.Where(Function(r) r.Trim() <> "").ToArray())
        Assert.Contains("EXEC sp_Pregl_WhmLokacii @Sifra_Oe='1', @Solsalix_ID='A'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZalihaPoLokacijaGiSobiraVlezotIIzlezot()
        ' A-01 got 60 kg of the lot with the receipt and gave 20 to the invoice.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-mag_sost", {"txtOrgEd", "txtLok"}, {"1", "A-01"}, "Sifra_Art", "LotBr", "Lokacija", "Kolic")
        Assert.Empty(Poraki)
        Assert.Equal("001002 L-2611 A-01 40", Redovi(0).Replace(".0000", ""))
        Assert.Equal(1, Redovi.Count(Function(r) r.Trim() <> "" AndAlso Not r.StartsWith(" ")))
        Assert.Contains("EXEC sp_SostojbaMag_po_Lotovi_Lokacii @LotBr=NULL", Sql.Log())
    End Sub

    ''' <summary>Types Tekst into a field of a code-table screen and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    <Fact>
    Public Sub StatusSeZacuvuvaIPovtornoOtvora()
        Dim Vrednosti As New List(Of String)
        Sql.VoEkran(Of WTrgP.MaskKatStatus)(Poraki, SqlStandIn.Meni("a-katstatus"),
            Sub(m)
                Vnesi(m, "txtSifra", "2")
                Vnesi(m, "txtMozeProdazba", "N")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtIme", "Osteteno")
                Vnesi(m, "txtNivo_Cena", "2")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra", "2")
                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtMozeProdazba").Text & "|" & SqlStandIn.Kontrola(m, "txtNivo_Cena").Text)
            End Sub)
        ' The first save, without a name, is refused with the program's message: not entered, field, name.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Assert.Equal({String.Concat({"nevneseno", "pole", "Ime"}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"Osteteno|N|2"}, Vrednosti)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKatStatus")))
    End Sub

    <Fact>
    Public Sub KarticaNaArtiklotPoLotoviILokacii()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-mag_kartart", {"txtOrgEd", "txtSifArt", "chSite"}, {"1", "001002", "D"}, "Sifra_Dok", "Broj_Dok", "LotBr", "Lokacija", "Vlez", "Izlez")
        Assert.Empty(Poraki)
        ' The receipt put the lot on A-01 and A-02, the invoice took 20 from A-01.
        Assert.Equal({"20 1 L-2611 A-01 60 0", "20 1 L-2611 A-02 40 0", "10 1 L-2611 A-01 0 20"},
                     Redovi.Where(Function(r) Not r.StartsWith(" ")).Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_Kartica_Artikal_SoLotBroj @Sifra_OE=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub SporedbaNaDokumentiteSoMagacinot()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-mag_sporedba", {"txtOrgEd", "chSite", "chPoArt", "chSamoRazl"}, {"1", "D", "D", "D"}, "Sifra_Dok", "Broj_Dok", "Sifra_Art", "KolMat", "KolMag", "Razlika")
        Assert.Empty(Poraki)
        ' The receipt's juice has no warehouse items; its sugar lies on the two locations.
        Assert.Contains("20 1 002001 60 0 60", Redovi.Select(Function(r) r.Replace(".0000", "")))
        Assert.DoesNotContain(Redovi, Function(r) r.StartsWith("20 1 001002 "))
    End Sub

    <Fact>
    Public Sub SporedbaNaZalihataSoMagacinot()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-spor_magmat_zal", {"txtOrgEd", "chSamoArtSoMag"}, {"1", "D"}, "Sifra_Art", "ZalMag")
        Assert.Empty(Poraki)
        ' Only the sugar has warehouse items: 100 in, 20 out.
        Assert.Equal({"001002 80"}, Redovi.Where(Function(r) Not r.StartsWith(" ")).Select(Function(r) r.Replace(".0000", "")).ToArray())
    End Sub

    <Fact>
    Public Sub KarticaPoKontrolenBrojBaraArtikl()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-kartart_kontrbr", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                ' Without an article the card refuses with the program's message.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Vnesi(p, "txtArtOd", "001002")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join(" ", {"Sifra_Dok", "LotBr", "Vlez", "Izlez"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnArtikl")}, Poraka)
        Assert.Equal({"20 L-2611 60 0", "20 L-2611 40 0", "10 L-2611 0 20"}, Redovi)
    End Sub

    <Fact>
    Public Sub ZalihaPoKontrolenBroj()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgEvKontrBr)("a-zalart_kontrbr", {"txtOrgEd", "chTekZal"}, {"1", "D"}, "Sifra_Art", "LotBr", "Kolic")
        Assert.Empty(Poraki)
        Assert.Equal({"001002 L-2611 80"}, Redovi.Where(Function(r) Not r.StartsWith(" ")).Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_Zaliha_Datum_SoLotBroj @Sifra_OE=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub SporedbaNaZalihataPoLotoviSoDokumentite()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgSporZalMatLot)("a-spor_zal_lot_mat", {"txtOrgEd", "txtArtOd", "txtArtDo"}, {"1", "001002", "002001"}, "Sifra_Art", "KolLot")
        Assert.Empty(Poraki)
        ' The sugar's lot items hold its 80; the juice has none.
        Assert.Equal({"001002 80", "002001 0"}, Redovi.Where(Function(r) Not r.StartsWith(" ")).Select(Function(r) r.Replace(".0000", "")).ToArray())
    End Sub
    <Fact>
    Public Sub PopisGiIzramnuvaSostojbiteNaMagacinot()
        Dim Prv As String = Nothing, Vtor As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPopisWHM)(Poraki, SqlStandIn.Meni("a-popis-whm"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "2")
                Dim Datum = CType(SqlStandIn.Kontrola(e, "txtDatum"), DateTimePicker)
                Datum.Focus()
                Datum.Value = New Date(2026, 10, 31)
                e.SelectNextControl(Datum, True, True, True, True)
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Prv = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' Once levelled, the same count finds nothing to level.
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Vtor = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 2's 30 of flour on U-01 are written off by a type-861 document.
        Assert.Contains("Zapi{an dokument", Prv)
        Assert.Contains("EXEC sp_ZacuvajMagStavr @DokrId=", Sql.Log())
        Assert.Contains("@Sifra_Art='001001', @Kolic=-30", Sql.Log())
        Assert.Contains("Nema niedna stavka za izramnuvawe.", Vtor)
    End Sub
End Class
