Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The master data from the Артикли menu, as a user keeps it: articles (a-katart), clients
''' (a-komint) and a code table (tariffs, a-tarifi) are added, found again with their stored values,
''' changed and deleted through the screens' own code against the SQL stand-in's seed.
''' </summary>
<Collection("WTrgP")>
Public Class SifrarniciTests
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

    ''' <summary>Opens a code-list combo box (it fills on entry), picks the code and moves on.</summary>
    Private Shared Sub Odberi(ByVal Ekran As Form, ByVal Ime As String, ByVal Sifra As String)
        Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(Ekran, Ime), ComboBox)
        Lista.Focus()
        Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(s) s.Sifra.Trim() = Sifra)
        Ekran.SelectNextControl(Lista, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs Rabota on the screen of the menu code; the program's questions (MsgKraj: delete?) are
    ''' answered yes, every other window is written down in Poraki.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    <Fact>
    Public Sub PostoeckiArtiklSeOtvoraSoZacuvanotoIme()
        Dim Ime As String = Nothing
        VoMaska("a-katart", Sub(m)
                                Vnesi(m, "txtSifra", "001001")
                                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Brasno T-400 1kg", Ime)
        Assert.Contains("EXEC sp_PodigniMatic @Sifra='001001', @Tabela='Katart'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NovArtiklSeZacuvuvaMenuvaIBrise()
        Dim Iminja As New List(Of String)
        VoMaska("a-katart", Sub(m)
                                Vnesi(m, "txtSifra", "009001")
                                Vnesi(m, "txtIme", "Test artikl")
                                Odberi(m, "lstSifTar", "001")
                                Vnesi(m, "txtEdM", "kom")
                                Vnesi(m, "txtMatUsl", "M")
                                Odberi(m, "lstSifPodg", "000002")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "009001")
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & CType(SqlStandIn.Kontrola(m, "lstSifTar"), ComboBox).Text)
                                Vnesi(m, "txtIme", "Test artikl 2")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "009001")
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "009001")
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Test artikl|(001)  DDV 18% (A)", "Test artikl 2", ""}, Iminja.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajArtikl @Sifra_Art='009001', @ImeArt='Test artikl'", Log)
        Assert.Contains("EXEC SP_IzmeniArtikl @Sifra_Art='009001', @ImeArt='Test artikl 2'", Log)
        Assert.Contains("EXEC sp_BrisiKatArt @Sifra_Art='009001'", Log)
    End Sub

    <Fact>
    Public Sub NovKomintentSeZacuvuvaMenuvaIBrise()
        Dim Vrednosti As New List(Of String)
        VoMaska("a-komint", Sub(m)
                                Vnesi(m, "txtSifra", "50")
                                Vnesi(m, "txtIme", "Nov kupuvac")
                                Vnesi(m, "txtAdresa", "Ulica 2")
                                Vnesi(m, "txtMesto", "Bitola")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtAdresa").Text & "|" & SqlStandIn.Kontrola(m, "txtMesto").Text)
                                Vnesi(m, "txtMesto", "Ohrid")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtMesto").Text)
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Nov kupuvac|Ulica 2|Bitola", "Ohrid", ""}, Vrednosti.ToArray())
        Assert.Contains("EXEC SP_IzmeniKomint @Sifra_Kup='000050'", Sql.Log())
        Assert.Contains("EXEC sp_BrisiMatic @Sifra='000050', @Tabela='Komint'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NovaTarifaSeZacuvuvaMenuvaIBrise()
        Dim Vrednosti As New List(Of String)
        VoMaska("a-tarifi", Sub(m)
                                Vnesi(m, "txtSifra", "3")
                                Vnesi(m, "txtIme", "DDV 10%")
                                Vnesi(m, "txtProcOsn", "10")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "3")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtProcOsn").Text)
                                Vnesi(m, "txtIme", "DDV 10% (V)")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "3")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "3")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"DDV 10%|10.0000", "DDV 10% (V)", ""}, Vrednosti.ToArray())
        Assert.Contains("EXEC SP_BrisiMatic @Sifra='003', @Tabela='TARIFI'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ArtiklBezTarifaNeSeZacuvuva()
        VoMaska("a-katart", Sub(m)
                                Vnesi(m, "txtSifra", "009002")
                                Vnesi(m, "txtIme", "Bez tarifa")
                                Pritisni(m, "cmdPotv")
                            End Sub)
        Assert.Single(Poraki)
        ' The program's text: "not entered" + "field" + the tariff field's name, from its resources.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Assert.Equal(String.Concat({"nevneseno", "pole", "tarifa"}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k)))), Poraki(0).Trim())
        Assert.DoesNotContain("SP_ZacuvajArtikl @Sifra_Art='009002'", Sql.Log())
    End Sub

End Class
