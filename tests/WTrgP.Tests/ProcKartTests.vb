Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The item card at sales prices: with "Prod cena" and "So danok" ticked a
''' receipt of seed/98zu-prockart.sql (unit 84, article 840001 bought at 40, sold at 100, VAT 18 %)
''' is valued at the sales price with tax, both in the opening balance and on its own row.
''' </summary>
<Collection("WTrgP")>
Public Class ProcKartTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    <Fact>
    Public Sub KarticaPoProdaznaCenaSoDanok()
        Dim Zaglavie As String = "", Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "84"
                SqlStandIn.Kontrola(p, "txtArt").Text = "840001"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 11, 30)
                CType(SqlStandIn.Kontrola(p, "chDanok"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chDokCena"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
                Zaglavie = String.Join(vbLf, Pregled.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                Redici = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) CStr(r.Cells("Broj_Dok").Value) & " " & CDec(r.Cells("ProdIznosDDV").Value).ToString("0.##")).ToArray()
                Izv.Close()
            End Sub)

        Assert.Empty(Poraki)
        ' The receipt of October opens the card at 10 x 118; November's receipt shows 5 x 118.
        Assert.Contains("ProdCena = D", Zaglavie)
        Assert.Contains("Vr_Vlez = 1180", Zaglavie)
        Assert.Equal({"2 590"}, Redici)
    End Sub
End Class
