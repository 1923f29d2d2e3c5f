Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param19.sql's (unit 36).
''' </summary>
<Collection("WTrgP")>
Public Class SttPoKomercTests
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

    ''' <summary>Sets a date field as a user does: it takes the focus, gets the date, and is left.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the viewer: the given columns of each row joined by
    ''' blanks, after the report's parameters (its labels) joined by "|"; closes it.
    ''' </summary>
    Private Shared Function Preview(ByVal Forma As Form, ByRef Parametri As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnPreview")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Parametri = String.Join("|", Pregled.Controls.OfType(Of Label)().Select(Function(l) l.Text))
        Dim Rez As String() = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    ' a-stt_pokomerc for unit 36 in March 2033: invoice 36/10/1 of salesman 36 to 003601 holds 2 of
    ' 036001 (brand 36, 20) and 3 of 036002 (brand 37, 30); division 1 number 36 and brand group 36 keep
    ' 036001's; "T" (the client's present salesman) puts both under salesman 37.
    <Fact>
    Public Sub ProdazbaPoKomercijalistiPoPodelbaZbirenBrandITekovenKomerc()
        Dim Par As String = ""
        Dim Site, Podelba, Zbiren, Tekoven As String()
        Dim Koloni As String() = {"Sifra_Pat", "Sifra_Brand", "Kolic", "Vrednost"}
        Sql.VoEkran(Of WTrgP.PodgSTTKomercReg)(Poraki, SqlStandIn.Meni("a-stt_pokomerc"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "36")
                Datum(p, "txtOd", New Date(2033, 3, 1))
                Datum(p, "txtDo", New Date(2033, 3, 31))
                Site = Preview(p, Par, Koloni)
                Vnesi(p, "txtDrugo1", "36")
                Podelba = Preview(p, Par, Koloni)
                Vnesi(p, "txtDrugo1", "")
                Vnesi(p, "txtSifZbiren", "36")
                Zbiren = Preview(p, Par, Koloni)
                Vnesi(p, "txtSifZbiren", "")
                Vnesi(p, "txtIstTek", "T")
                Tekoven = Preview(p, Par, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"36 36 2 20", "36 37 3 30"}, Site)
        Assert.Equal({"36 36 2 20"}, Podelba)
        Assert.Equal({"36 36 2 20"}, Zbiren)
        Assert.Equal({"37 36 2 20", "37 37 3 30"}, Tekoven)
    End Sub
End Class
