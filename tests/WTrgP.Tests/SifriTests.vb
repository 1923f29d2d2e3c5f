Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The code tables and divisions (Артикли → code tables, their lists and the division
''' layers): a row typed into a code-table screen is saved and found again by its code; the lists
''' show the stored rows (seed/98h-sifri.sql) through the screens' own code.
''' </summary>
<Collection("WTrgP")>
Public Class SifriTests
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

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>Runs Rabota on the screen of the menu code; every other window is written down in Poraki.</summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    ''' <summary>
    ''' Types the code and then each "field=value" of Polinja into the screen of Kod, saves, types the
    ''' code again and gives the values the fields show.
    ''' </summary>
    Private Function ZacuvajOtvori(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String) As String
        Dim Najdeno As String = Nothing
        Dim Parovi As String()() = Polinja.Split(";"c).Select(Function(p) p.Split("="c)).ToArray()
        VoMaska(Kod, Sub(m)
                         Vnesi(m, "txtSifra", Sifra)
                         For Each p As String() In Parovi
                             Vnesi(m, p(0), p(1))
                         Next
                         Pritisni(m, "cmdPotv")
                         Vnesi(m, "txtSifra", "")
                         Vnesi(m, "txtSifra", Sifra)
                         Najdeno = String.Join(";", Parovi.Select(Function(p) p(0) & "=" & SqlStandIn.Kontrola(m, p(0)).Text.Trim()))
                     End Sub)
        Return Najdeno
    End Function

    ' Each code table of the Артикли menu: a new code with its required fields, saved and found again.
    <Theory>
    <InlineData("a-grupi", "944", "txtIme=Test grupa", "SP_ZacuvajGrupa")>
    <InlineData("a-patnik", "944", "txtIme=Test patnik;txtSMesto=Bitola", "SP_ZacuvajPatnik")>
    <InlineData("a-orged", "944", "txtIme=Test edinica;txtGM=M;txtMF=M;txtSoDanok=D;txtDaliFin=N", "SP_ZacuvajOE")>
    <InlineData("a-tipdok", "944", "txtIme=Test dokument;txtSifra_Nal=945;txtDaliMater=D;txtDev=N;txtPlus_Minus=-;txtVl_Izl=I;txtTipDok=1;txtSifra_Za=1;txtDaliFin=D;txtDaliMarza=N;txtProTar=DN;txtVoDDV_Knig=D;txtVoTrg_Knig=N;txtKoeKto=1200;txtAnalKupDob=N", "SP_ZacuvajTipDok")>
    <InlineData("a-tipnal", "944", "txtIme=Test nalog;txtKnizi=D;txtSvojNalog=N", "SP_ZacuvajNalog")>
    <InlineData("a-drgpodel", "944", "txtIme=Test brend", "SP_ZacuvajBrand")>
    <InlineData("a-ktoan", "9440", "txtIme=Test konto;txtDaliOrg=N;txtDaliKupuv=K;txtDaliDev=N;txtOtvPrenos=D;txtMozeTrans=D", "SP_ZacuvajAnal")>
    <InlineData("a-edmeri", "KG9", "txtIme=Test merka;txtOpis=Proba", "SP_ZacuvajEdmeriList")>
    <InlineData("a-edmeri", "943", "txtIme=Samo broevi", "SP_ZacuvajEdmeriList")>
    <InlineData("a-podoblast", "944", "txtIme=Test podoblast", "sp_ZacuvajPodOblast")>
    <InlineData("a-layout", "944", "txtIme=Test raspored", "SP_ZacuvajLayOut")>
    <InlineData("a-layoutunit", "944", "txtIme=Test edinica", "SP_ZacuvajLayOutUnit")>
    <InlineData("a-layoutunit", "946", "txtIme=Edinica so parametri;txtParamLayoutUnit1=A;txtParamLayoutUnit2=B", "SP_ZacuvajLayOutUnit")>
    <InlineData("a-kathier", "944", "txtIme=Test hierarhija;txtAltIme=Test", "SP_ZacuvajKatHier")>
    <InlineData("a-formuladef", "F944", "txtIme=Test formula;txtDaliZaok=D;txtBrDecimali=2", "SP_ZacuvajFormulaDef")>
    Public Sub NovaSifraSeZacuvuvaIOtvora(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String, ByVal Proc As String)
        Dim Najdeno As String = ZacuvajOtvori(Kod, Sifra, Polinja)
        Assert.Empty(Poraki)
        Assert.Equal(Polinja, Najdeno)
        Assert.Contains("EXEC " & Proc & " ", Sql.Log())
    End Sub

    ' One harmless mistake per code-table screen: the program names the first required field left
    ' empty (or refuses a unit code of zeros only) and saves nothing.
    <Theory>
    <InlineData("a-orged", "943", "txtIme=Bez oznaka", "NevnesenoPoleGM", "@Sifra_OE=943")>
    <InlineData("a-tipdok", "948", "txtIme=Bez nalog", "NevnesenoPoleSif nal", "@Sifra_Dok=948")>
    <InlineData("a-tipnal", "943", "txtIme=Bez knizenje", "NevnesenoPoleKnizi", "@Sifra_Nal=943")>
    <InlineData("a-edmeri", "000", "txtIme=Samo nuli", "", "@Edmera='000'")>
    Public Sub GreskaVoSifraNeSeZacuvuva(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String, ByVal Poraka As String, ByVal Param As String)
        ZacuvajOtvori(Kod, Sifra, Polinja)
        Assert.Equal({If(Poraka = "", "", Poraka & vbLf & vbLf)}, Poraki.ToArray())
        Assert.DoesNotContain(Param, Sql.Log())
    End Sub

    ' The list's grid view: opens Kod, shows it as a grid and gives its rows as "code name" (the
    ' first two filled columns: the document and journal types fill their own pair).
    Private Function Lista(ByVal Kod As String) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgBezParam)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", r.Row.ItemArray.Select(Function(v) Convert.ToString(v).Trim()).Where(Function(v) v <> "").Take(2))).ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    ' The lists of the code tables and divisions that share the code-and-name review: each shows
    ' the row seed 98h stored in its table (the sales channels: seed 92's channel 71, as a new
    ' channel would show in other areas' lists of all channels).
    <Theory>
    <InlineData("a-pregpatnik", "945 Patnik 945")>
    <InlineData("a-pregtar", "945 Tarifa 945")>
    <InlineData("a-preggr", "945 Grupa 945")>
    <InlineData("a-pregorg", "945 Edinica 945")>
    <InlineData("a-pregtipdok", "945 Dokument 945")>
    <InlineData("a-pregtipnal", "945 Nalog 945")>
    <InlineData("a-preg_grnar", "945 Grupa naracki 945")>
    <InlineData("a-pdrgpodel", "945 Brend 945")>
    <InlineData("a-pregvidprod", "945 Vid 945")>
    <InlineData("a-pregkanalprod", "71 Golemoprodazba")>
    <InlineData("a-pod_art1", "945 Oznaka1 945")>
    <InlineData("a-pod_art3", "945 Oznaka3 945")>
    <InlineData("a-pod_art4", "945 Oznaka4 945")>
    <InlineData("a-pod_art5", "945 Oznaka5 945")>
    <InlineData("a-pod_art6", "945 Oznaka6 945")>
    <InlineData("a-pod_art7", "945 Oznaka7 945")>
    <InlineData("a-pod_kom1", "945 KOznaka1 945")>
    <InlineData("a-pod_kom2", "945 KOznaka2 945")>
    <InlineData("a-pod_kom3", "945 KOznaka3 945")>
    <InlineData("a-pod_kom4", "945 KOznaka4 945")>
    <InlineData("a-pod_kom5", "945 KOznaka5 945")>
    <InlineData("a-pod_kom6", "945 KOznaka6 945")>
    <InlineData("a-pod_kom7", "945 KOznaka7 945")>
    Public Sub ListataGoPokazuvaZacuvaniotRed(ByVal Kod As String, ByVal Red As String)
        Dim Redovi As String() = Lista(Kod)
        Assert.Empty(Poraki)
        Assert.Contains(Red, Redovi)
    End Sub

    ''' <summary>Types Vrednosti into Polinja of the list screen T, shows it as a grid and gives the rows' Koloni.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Trim().Replace(".0000", "")))).
                    Where(Function(r) r.Trim() <> "").ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaKontaPoKlasaIDel()
        ' a-pregkto: class 9, codes 945*: the seeded account 9450 alone.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPregAnal)("a-pregkto", {"txtKlas", "txtSifKtoDel"}, {"9", "945*"}, "Kto_Anal", "ImeAnal", "Kto_Sint")
        Assert.Empty(Poraki)
        Assert.Equal({"9450 Konto 9450 945"}, Redovi)
        Assert.Contains("EXEC sp_PreglAnal @Klasa='9', @DelSifKto='945%'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaHierarhijata()
        ' a-pregkathier, all levels: the seeded level 945 and the one under it with its parent's name.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPreglKatHier)("a-pregkathier", {}, {}, "Sifra_KHier", "Ime_KHier", "Ime_KHier_Hier")
        Assert.Empty(Poraki)
        Assert.Contains("945 Hierarhija 945 ", Redovi)
        Assert.Contains("9451 Hierarhija 9451 Hierarhija 945", Redovi)
    End Sub

    <Fact>
    Public Sub PregledNaPodgrupiSoGrupata()
        ' a-pregpgr: the stored subgroups (seed 10) with their group's name, by group.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPodgrArt)("a-pregpgr", {}, {}, "Sifra_Podg", "Ime_Podg", "Ime_Gr")
        Assert.Empty(Poraki)
        ' Only the first seed's subgroups: the other units' seeds add subgroups of their own (94…, 99…).
        Assert.Equal({"000001 Brasno i secer Prehrana", "000002 Sokovi Pijaloci"}, Redovi.Where(Function(r) r.StartsWith("0000")).ToArray())
    End Sub

    <Fact>
    Public Sub PregledNaGrupiOrgEdinici()
        ' a-pr_gr_orged: the seeded group GR945 with its unit 945.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPrGrOrgEd)("a-pr_gr_orged", {}, {}, "Sif_GrOrg", "Ime_GrOrg", "Sifra_OE", "ImeOrg")
        Assert.Empty(Poraki)
        Assert.Contains("GR945 Grupa edinici 945 945 Edinica 945", Redovi)
        Assert.Contains("EXEC sp_Pregled_GrOrg", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaCrrKodovi()
        ' a-pregcrrkodovi of type T9 and level N9: the seeded code 945 alone.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgCrrKodovi)("a-pregcrrkodovi", {"txtTip", "txtNivo"}, {"T9", "N9"}, "Sifra_Crr", "ImeCrr")
        Assert.Empty(Poraki)
        Assert.Equal({"945 Crr kod 945"}, Redovi)
        Assert.Contains("EXEC sp_PregledCrrKodovi @Tip_Crr='T9', @Nivo_Crr='N9'", Sql.Log())
    End Sub
End Class
