Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop (issue 53, part
''' param6), chosen as a user does. The rows are seed/99zz-param6.sql's: unit 22's packaging of June 2030.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc6Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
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

End Class
