Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param6.sql's: unit 22's packaging of June 2030.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc6Tests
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

    ' a-dnizvdistr_PP for unit 22 in June 2030, carrier 000001, the list of orders scrolled to its
    ' second row (by name): the packaging page holds 'Alfa amb 22' (002202) before 'Zeta amb 22'.
    <Fact>
    Public Sub DnevenIzvestajAmbalazaPoIme()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdArt)(Poraki, SqlStandIn.Meni("a-dnizvdistr_PP"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "22"
                SqlStandIn.Kontrola(p, "txtPrev").Text = "000001"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2030, 6, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2030, 6, 30)
                CType(SqlStandIn.Kontrola(p, "lstPodr"), ListBox).TopIndex = 1
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Viewer.ShowNthPage(2)
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) CStr(r.Cells("Sifra_Amb").Value) & " " & CStr(r.Cells("ImeAmb").Value) & " " & Convert.ToString(r.Cells("Kolic").Value)).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"002202 Alfa amb 22 5", "002201 Zeta amb 22 3"}, Redovi)
    End Sub

    ' a-cen-izveden for client 000048, articles 002203-002204, brand group 22 typed (0022): only 002203, whose
    ' brand 22 is of that group (wholesale 50), not 002204 of brand 23.
    <Fact>
    Public Sub IzvedeniCeniZaZbirenBrend()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgCenPoKomint)(Poraki, SqlStandIn.Meni("a-cen-izveden"),
            Sub(p)
                Vnesi(p, "txtArtOd", "002203")
                Vnesi(p, "txtArtDo", "002204")
                Vnesi(p, "txtSifZbiren", "22")
                Vnesi(p, "txtKom", "000048")
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) CStr(r.Cells("Sifra_Art").Value) & " " & CDec(r.Cells("Osn_Cena").Value).ToString("0")).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"002203 50"}, Redovi)
    End Sub

End Class
