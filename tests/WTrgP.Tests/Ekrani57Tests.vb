Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 57, items 3 to 5: a-cen_so_zal with a location, a-rabnal-pp-fazi reopened and
''' a-toplistaorg grouped by buyer, driven from the menu as a user does.
''' </summary>
<Collection("WTrgP")>
Public Class Ekrani57Tests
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
        Application.DoEvents()
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = True Else CType(Kopce, CheckBox).Checked = True
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ' a-cen_so_zal, unit 30 on 31.12.2031, location L30 (its description line 'LokL30' is 8 characters):
    ' Preview lists 030001 and 030003; with "Kontra" ticked only 030002 (location M30).
    <Fact>
    Public Sub CenovnikSoZalihaPoLokacijaIKontra()
        Dim Lok As String() = Nothing, Kontra As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgCenSoZal)(Poraki, SqlStandIn.Meni("a-cen_so_zal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "30")
                Izberi(p, "chNaDatum")
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2031, 12, 31)
                Dim Strana As Control = SqlStandIn.Kontrola(p, "txtLok").Parent
                Do Until Strana Is Nothing OrElse TypeOf Strana Is TabPage
                    Strana = Strana.Parent
                Loop
                If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
                Vnesi(p, "txtLok", "L30")
                Izberi(p, "btnPreview")
                For i As Integer = 1 To 2
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    Dim Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Function(r) Tekst(r.Cells("Sifra_Art").Value)).ToArray()
                    Izv.Close()
                    If i = 1 Then Lok = Redovi Else Kontra = Redovi
                    Izberi(p, "chLok")
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"030001", "030003"}, Lok)
        Assert.Equal({"030002"}, Kontra)
    End Sub
End Class
