' Three menu-driven tests for WTrgP screens. The first reads a price list with stock filtered by
' location and then inverted. The second saves a work-order phase and reads it back on a reopened
' screen. The third shows the top list grouped by buyer. Each test runs its screen through the
' fixture's VoEkran with the Poraki list, and in the order-phase test also with a handler for
' other windows; each test then asserts that Poraki stayed empty. Vnesi and Izberi fill fields and
' tick options so the screens' handlers run, and Tekst normalises cell values so report rows
' compare as plain strings.
Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' a-cen_so_zal with a location, a-rabnal-pp-fazi reopened and
''' a-toplistaorg grouped by buyer, driven from the menu as a user does.
''' </summary>
<Collection("WTrgP")>
Public Class CenovnikFazaTopListaTests
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Messages seen while the screens ran; every test requires it to stay empty.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' The pointer is moved on the fixture's UI thread, not the test thread.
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
        ' Any control that is not a RadioButton is cast to CheckBox, so other control types throw
        ' InvalidCastException.
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = True Else CType(Kopce, CheckBox).Checked = True
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        ' Numbers are cut to at most two decimals without trailing zeros: 10.00 gives "10" and
        ' 58.50 gives "58.5", matching the expected row texts.
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        ' Convert.ToString turns Nothing and DBNull into "", which lets the row filter in the
        ' top-list test drop blank codes.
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
                ' Walks up from txtLok to the TabPage holding it and selects that tab, so the
                ' field is visible before typing; if it sits on no tab, nothing is changed.
                Dim Strana As Control = SqlStandIn.Kontrola(p, "txtLok").Parent
                Do Until Strana Is Nothing OrElse TypeOf Strana Is TabPage
                    Strana = Strana.Parent
                Loop
                If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
                Vnesi(p, "txtLok", "L30")
                Izberi(p, "btnPreview")
                ' The first pass uses the location filter alone; after chLok is ticked the second
                ' pass gives the inverted list.
                For i As Integer = 1 To 2
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    ' Last picks the newest report window; closing it below keeps the second pass
                    ' from reading the first one.
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    Dim Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Function(r) Tekst(r.Cells("Sifra_Art").Value)).ToArray()
                    Izv.Close()
                    If i = 1 Then Lok = Redovi Else Kontra = Redovi
                    ' On the second pass the box is already ticked, so it stays on.
                    Izberi(p, "chLok")
                Next
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"030001", "030003"}, Lok)
        Assert.Equal({"030002"}, Kontra)
    End Sub

    ' a-rabnal-pp-fazi, unit 17, order 17/171 from the list, phase 92: 25 and a text saved; the screen
    ' opened again on 17/171/92 shows them, and Zapisi keeps them.
    <Fact>
    Public Sub FazaOtvorenaPovtornoGiPokazuvaKolicinataITekstot()
        Dim Pokazano As String = "", Zapisano As String = ""
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                For i As Integer = 1 To 2
                    ' Opened straight through MeniAktSite twice: the first pass enters the data,
                    ' the second reads what the screen loads.
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-rabnal-pp-fazi", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOETros", "17")
                    Dim Faza = CType(SqlStandIn.Kontrola(m, "cmbFazi"), ComboBox)
                    Faza.Focus()
                    ' Choosing index 1 and moving on lets the combo's handlers load that phase
                    ' before the quantity and text are used.
                    Faza.SelectedIndex = 1
                    m.SelectNextControl(Faza, True, True, True, True)
                    If i = 1 Then
                        Vnesi(m, "txtKolic", "25")
                        Vnesi(m, "txtOpisFaza", "Testo za 25")
                    Else
                        ' Joined with "|" so it has the same shape as the database read below.
                        Pokazano = SqlStandIn.Kontrola(m, "txtKolic").Text & "|" & SqlStandIn.Kontrola(m, "txtOpisFaza").Text
                    End If
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button)
                    Kopce.Focus()
                    Kopce.PerformClick()
                    m.Close()
                Next
            End Sub,
            Sub(f)
                ' Handler for windows other than the screen: the end prompt is confirmed with its
                ' yes button.
                If TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf f Is WTrgP.frmSelektRabNalGen Then
                    Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                    ' Rows are numbered from 1; First throws if no order 171 is listed. OnKeyDown
                    ' is protected, so Enter is sent by reflection to pick the row as a keypress
                    ' would.
                    l.OdiNaRedicaKolona(Enumerable.Range(1, l.BrojNaRedici).First(Function(r) l.Pole("Broj_RabN", r).Trim() = "171"), "Sifra_OERab")
                    Application.DoEvents()
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.ActiveControl, New Object() {New KeyEventArgs(Keys.Enter)})
                ElseIf Not f.IsMdiChild Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        ' A separate connection with pooling off reads the saved phase row from the database
        ' itself.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand("SELECT f.Kolic || '|' || f.OpisRNPPfaza FROM RabNalPPFazi f JOIN RabNal r ON r.RabNalID = f.RabNalID WHERE r.Sifra_oeRab = 17 AND r.Broj_RabN = 171 AND f.Sifra_PFaza = 92", v)
            v.Open()
            Zapisano = Convert.ToString(k.ExecuteScalar())
        End Using
        Assert.Empty(Poraki)
        ' Accepts 25 with or without zero decimals, for example "25.00|Testo za 25".
        Assert.Matches("^25(\.0+)?\|Testo za 25$", Pokazano)
        Assert.Matches("^25(\.0+)?\|Testo za 25$", Zapisano)
    End Sub

    ' a-toplistaorg, unit 20 in October 2027, grouped by buyer ("Komint"), Ekran: a row a buyer.
    <Fact>
    Public Sub TopListaPoKupuvacNaEkran()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistaorg"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "20")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2027, 10, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2027, 10, 31)
                Izberi(p, "optPoKomint")
                Izberi(p, "btnEkran")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Rows are read from the grid's currency manager; rows with an empty unit code are
                ' dropped, and each remaining row becomes "code name quantity value", so a
                ' quantity of 10.00 reads "10".
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Tekst(r("Sifra_OE")) <> "").
                    Select(Function(r) String.Join(" ", {"Sifra_OE", "ImeOrg", "Kolic", "Vrednost"}.Select(Function(c) Tekst(r(c))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"020001 Kupuvac 20/1 10 500", "020002 Kupuvac 20/2 4 200"}, Redovi)
    End Sub
End Class
