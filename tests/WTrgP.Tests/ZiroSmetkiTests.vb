Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The save and delete procedures: a parameter the screen sends that picks the row or
''' decides what is written takes effect on the stand-in (seed 99zz-param3.sql, unit 19).
''' </summary>
<Collection("WTrgP")>
Public Class ZiroSmetkiTests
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

    ''' <summary>Runs Rabota on the screen of the menu code; every window the program shows is written down in Poraki.</summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    <Fact>
    Public Sub ZiroSmetkaNaKomintentSeBrise()
        ' a-kbanki: client 000001's accounts no. 91 and 92 saved; no. 91 deleted (SP_BrisiMatic by
        ' @Sifra_kup, @RbrBan), typed again it is gone while no. 92 still shows its account.
        Dim Prva As String = Nothing, Vtora As String = Nothing
        Dim Kluc = Sub(m As Form, Rbr As String)
                       Vnesi(m, "txtSifKom", "000001")
                       Vnesi(m, "txtRbrBan", Rbr)
                   End Sub
        VoMaska("a-kbanki", Sub(m)
                                For Each Rbr As String In {"91", "92"}
                                    Kluc(m, Rbr)
                                    Vnesi(m, "txtSifBanka", "300")
                                    Vnesi(m, "txtZiroSka", "3000000000191" & Rbr)
                                    Pritisni(m, "cmdPotv")
                                Next
                                Kluc(m, "91")
                                Pritisni(m, "cmdBrisi")
                                Kluc(m, "91")
                                Prva = SqlStandIn.Kontrola(m, "txtZiroSka").Text
                                Kluc(m, "92")
                                Vtora = SqlStandIn.Kontrola(m, "txtZiroSka").Text
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("", Prva)
        Assert.Equal("300000000019192", Vtora)
    End Sub
End Class
