Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Procedures of record classes the README called unreached, which a screen that a
''' menu code opens does call: a-preg_konsig's declaration field (MaskKonsDok.OdberiKonsDok,
''' SP_VlezoviKons) and a-katpakuv (BazaKatPakuv: sp_PodigniKatPakuv, SP_ZacuvajKatPakuv).
''' </summary>
<Collection("WTrgP")>
Public Class KonsPakuvTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>a-preg_konsig: declaration ECD-88 lists unit 88's consignment entry 48/8801 to pick.</summary>
    <Fact>
    Public Sub DeklaracijaNudiVlezoviteNaKonsignacija()
        Dim Objekti As String = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-preg_konsig"),
            Sub(p)
                Vnesi(p, "txtBrECD", "ECD-88")
                Objekti = String.Join(",", CType(SqlStandIn.Kontrola(p, "lstObj"), ComboBox).Items.Cast(Of WTrgP.OpstSifrovnik)().Select(Function(o) o.Sifra.Trim()))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("88-48/8801", Objekti)
    End Sub

    ''' <summary>a-katpakuv: a box of 12 of article 001001 is saved and opens again.</summary>
    <Fact>
    Public Sub PakuvanjeNaArtikalSeZacuvuvaIPovtornoOtvora()
        Dim Vrednost As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKatPakuv)(Poraki, SqlStandIn.Meni("a-katpakuv"),
            Sub(m)
                Vnesi(m, "txtSifra_Art", "001001")
                Vnesi(m, "txtSifra_KatPak", "1")
                Vnesi(m, "txtSodrzi_Kolic", "12")
                Vnesi(m, "txtNom_Pakuv", "B2701")
                CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                Vnesi(m, "txtSifra_Art", "001001")
                Vnesi(m, "txtSifra_KatPak", "1")
                Vrednost = SqlStandIn.Kontrola(m, "txtSodrzi_Kolic").Text & "|" & SqlStandIn.Kontrola(m, "txtNom_Pakuv").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("12.0000|B2701", Vrednost)
    End Sub
End Class
