Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' a-sm-cenartprod: an article's sales price lists (ObrSMCenArtProdGen), on the stand-in's rows of
''' seed/98zc-cenartprod.sql (article 670001 of unit 67).
''' </summary>
<Collection("WTrgP")>
Public Class CenArtProdTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Runs Akcija on the screen while every price list choice window (frmSelektCena) that comes
    ''' up is answered by clicking Kopce on it (after the timer's Tick, in which Mono runs no other
    ''' Tick of it). The events waiting are handled first, so that
    ''' VoEkran's timer for messages, overdue while the test ran, does not take the window first.
    ''' </summary>
    Private Shared Sub SoIzbor(ByVal Ekran As Form, ByVal Kopce As String, ByVal Akcija As Action)
        Using Odgovor As New Timer With {.Interval = 20}
            AddHandler Odgovor.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.frmSelektCena)().ToList().ForEach(
                Sub(f)
                    If f.Tag Is Nothing Then
                        f.Tag = Kopce
                        f.BeginInvoke(New Action(Sub() CType(SqlStandIn.Kontrola(f, Kopce), Button).PerformClick()))
                    End If
                End Sub)
            Application.DoEvents()
            Odgovor.Start()
            Akcija()
        End Using
        ' An article left in its field is validated again as the window closes, which would ask
        ' the choice once more with no one to answer it.
        SqlStandIn.Kontrola(Ekran, "txtWArt").Text = ""

    End Sub

    ''' <summary>Types the article into its field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub VnesiArt(ByVal Ekran As Form, ByVal SifArt As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, "txtWArt")
        Pole.Focus()
        Pole.Text = SifArt
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Fills the new price's validity (the whole of year Godina) and price and saves it.</summary>
    Private Shared Sub Zacuvaj(ByVal Ekran As Form, ByVal Cena As String, ByVal Godina As Integer)
        CType(SqlStandIn.Kontrola(Ekran, "txtWVaziOd"), DateTimePicker).Value = New Date(Godina, 1, 1)
        CType(SqlStandIn.Kontrola(Ekran, "txtWVaziDo"), DateTimePicker).Value = New Date(Godina, 12, 31)
        SqlStandIn.Kontrola(Ekran, "txtWNovaCenaProd").Text = Cena
        CType(SqlStandIn.Kontrola(Ekran, "cmdObrabotka"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ProdaznaCenaNaArtiklotSeZacuvuvaIOtvora()
        Dim Pred As String = "", Cena As String = "", Od As Date, Dob As Date, Id As String = ""
        ' A new regular price of 670001 at 120 for next year (2027 on 17.12.2026: the program refuses
        ' a new price that starts before today) is saved; reopening and choosing it in the choice
        ' window shows it; changing it to 0 gives the program's own message, unsaved.
        Dim Godina As Integer = Date.Today.Year + 1
        Sql.VoEkran(Of WTrgP.ObrSMCenArtProdGen)(Poraki, SqlStandIn.Meni("a-sm-cenartprod"),
            Sub(o)
                SoIzbor(o, "btnNovRedoven",
                    Sub()
                        VnesiArt(o, "670001")
                        Pred = SqlStandIn.Kontrola(o, "lbltxtWTekNabCena").Text
                        Zacuvaj(o, "120", Godina)
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Sql.VoEkran(Of WTrgP.ObrSMCenArtProdGen)(Poraki, SqlStandIn.Meni("a-sm-cenartprod"),
            Sub(o)
                SoIzbor(o, "btnOdberi",
                    Sub()
                        VnesiArt(o, "670001")
                        Cena = SqlStandIn.Kontrola(o, "txtWNovaCenaProd").Text
                        Od = CType(SqlStandIn.Kontrola(o, "txtWVaziOd"), DateTimePicker).Value
                        Dob = CType(SqlStandIn.Kontrola(o, "txtWVaziDo"), DateTimePicker).Value
                        Id = SqlStandIn.Kontrola(o, "lbltxtWIDCen").Text
                        SqlStandIn.Kontrola(o, "txtWNovaCenaProd").Text = "0"
                        CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    End Sub)
            End Sub)
        Assert.Equal("80.00", Pred)
        Assert.Equal("120.00", Cena)
        Assert.Equal(New Date(Godina, 1, 1), Od.Date)
        Assert.Equal(New Date(Godina, 12, 31), Dob.Date)
        Assert.Equal("1", Id)
        Assert.Single(Poraki)
        Assert.DoesNotContain("EXEC sp_SM_IzmeniSMCenArtProd", Sql.Log())
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_SM_ZacuvajSMCenArtProd @")))
        Assert.Contains("EXEC SP_SM_Podigni_SMCenArtProd_1 @Sifra_Art='670001', @SmCenArtProdId=1", Sql.Log())
    End Sub
End Class
