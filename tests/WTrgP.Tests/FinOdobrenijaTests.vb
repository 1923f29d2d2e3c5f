Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param21.sql's (unit 40, March 2040).
''' </summary>
<Collection("WTrgP")>
Public Class FinOdobrenijaTests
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

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-vnes_finodb with Konfig Odobr_PoUplati 'N' (approvals by invoice, no payment fields): buyer
    ' 004001's unpaid F-4001 of 1180 takes its 5 %, 59.
    <Fact>
    Public Sub FinansiskiOdobrenijaPoFakturi()
        Dim Rezultat As String = Nothing
        Izvrsi("UPDATE Konfig SET Odobr_PoUplati = 'N'")
        Try
            Sql.VoEkran(Of WTrgP.ObrOdobrenija)(Poraki, SqlStandIn.Meni("a-vnes_finodb"),
                Sub(o)
                    Vnesi(o, "txtSifKup", "004001")
                    Vnesi(o, "txtPecOdob", "N")
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Application.DoEvents()
                    Rezultat = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET Odobr_PoUplati = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("VNESENI SE 1 STAVKI", Rezultat)
        Assert.Contains("@Sifra_Kup='004001', @Dolzi=-59, @Pobaruva=0", Sql.Log())
    End Sub
End Class
