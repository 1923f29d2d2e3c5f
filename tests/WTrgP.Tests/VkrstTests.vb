' Drives the PodgVkrstProdKom screen through the SqlStandIn fixture, filling its fields as a user
' would and clicking cmdPrikazi. Redovi then reads the first page of the IzvPreglOpst report
' window that the click opens, and closes that window so the next click opens a fresh one. Both
' tests fill the same fields for unit 53 over June 2023 with division 945 in txtPod1. The first
' test also previews again with chKPod1 ticked and checks the logged parameters. The second test
' toggles chSkraten before filling, then expects the same single row.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The crossed sales (PodgVkrstProdKom, a-vkrs_pokom) filtered by a buyer division:
''' unit 53's June 2023 (seed 98p-vkrst.sql) sold buyer 000053, of division 945, and buyer 000001.
''' </summary>
<Collection("WTrgP")>
Public Class VkrstTests
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this list starts empty every time; it is
    ''' handed to every VoEkran call and must still be empty at the end.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>The first nine columns of the rows on the report window's first page, then closes it.</summary>
    Private Shared Function Redovi() As String()
        ' Waits up to ten seconds for the report window, pumping messages with DoEvents so the UI
        ' can open it; if the window never appears, Single below throws and the test fails.
        Dim Kraj As Date = Date.Now.AddSeconds(10)
        Do While Not Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any() AndAlso Date.Now < Kraj
            Application.DoEvents()
        Loop
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        ' Page 1 is shown before the DataGridView inside the viewer is read, so the rows returned
        ' are only that page's rows.
        Viewer.ShowNthPage(1)
        Dim Grid As DataGridView = Viewer.Controls.OfType(Of DataGridView)().Single()
        ' Each row becomes its first nine cell values joined by "|", with Convert.ToString turning
        ' Nothing into an empty string, e.g. "000053|Kupuvac Oznaka|06|06|2|94.4|80|80|0".
        Dim Rez As String() = Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Take(9).Select(Function(c) Convert.ToString(c.Value)))).ToArray()
        ' Closing the window matters because the next call finds the report with Single, which
        ' would throw if two previews were open.
        Izv.Close()
        Return Rez
    End Function

    <Fact>
    Public Sub DivizijaNaKupuvacOgranicuvaRedovi()
        ' Both arrays are filled inside the lambda below, so they are declared outside it and
        ' checked once VoEkran returns.
        Dim SoDiv As String() = Nothing, BezDiv As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-vkrs_pokom"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "53"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2023, 6, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2023, 6, 30)
                Dim Prikazi As CheckedListBox = CType(SqlStandIn.Kontrola(p, "lstPrikazi"), CheckedListBox)
                Prikazi.SetItemChecked(0, True)
                Prikazi.SetItemChecked(2, True)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "optLevoKomint"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "optDesnoMes"), RadioButton).Checked = True
                SqlStandIn.Kontrola(p, "txtPod1").Text = "945"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Read before chKPod1 is ticked, so SoDiv holds the plain division filter and
                ' BezDiv the inverted one.
                SoDiv = Redovi()
                ' The contra box: all but division 945.
                CType(SqlStandIn.Kontrola(p, "chKPod1"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                BezDiv = Redovi()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000053|Kupuvac Oznaka|06|06|2|94.4|80|80|0"}, SoDiv)
        Assert.Equal({"000001|Kupuvac|06|06|1|63|60|60|0"}, BezDiv)
        ' The log must show the division value and the ticked contra box as query parameters, not
        ' just the filtered rows.
        Assert.Contains("@Pod1=945", Sql.Log())
        Assert.Contains("@KFPod1='D'", Sql.Log())
    End Sub

    ' The short active count ticked and unticked again leaves the seven contra boxes clear, so
    ' division 945 still selects its buyer 000053 (before, all seven came back ticked and hidden).
    <Fact>
    Public Sub SkratenVkluciIskluciKontraOstanuvaPrazna()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-vkrs_pokom"),
            Sub(p)
                Dim Skraten As CheckBox = CType(SqlStandIn.Kontrola(p, "chSkraten"), CheckBox)
                Skraten.Checked = True
                Skraten.Checked = False
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "53"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2023, 6, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2023, 6, 30)
                Dim Prikazi As CheckedListBox = CType(SqlStandIn.Kontrola(p, "lstPrikazi"), CheckedListBox)
                Prikazi.SetItemChecked(0, True)
                Prikazi.SetItemChecked(2, True)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "optLevoKomint"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "optDesnoMes"), RadioButton).Checked = True
                SqlStandIn.Kontrola(p, "txtPod1").Text = "945"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Rez = Redovi()
            End Sub)
        Assert.Empty(Poraki)
        ' The expected row is identical to SoDiv in the first test, so toggling chSkraten must
        ' leave the filter's result unchanged.
        Assert.Equal({"000053|Kupuvac Oznaka|06|06|2|94.4|80|80|0"}, Rez)
    End Sub
End Class
