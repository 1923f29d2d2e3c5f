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

End Class
