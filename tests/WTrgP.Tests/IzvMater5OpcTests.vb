Imports System.IO
Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The prints and document views of the material area whose procedure the stand-in lacked (issue 39,
''' izv5): each screen opened from its menu code, a Konfig column set first where the path needs it
''' (as a-konfigizm would, and set back), the fields typed and the button pressed; the rows read back
''' from the report window, or the print's calls from the stand-in's log. The rows come from
''' seed/99v-izv5.sql (unit 4, articles 404xxx).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMater5OpcTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>Printer is UrediTests' CUPS queue Labeli, which keeps each printed job in its spool.</summary>
    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Stampac = Printer
        ' The pointer goes to the screen's corner, away from the main menu's entries (see UnvOpcTests).
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal p As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    ''' <summary>Clicks a button as a user does: the button takes the focus first.</summary>
    Private Shared Sub Pritisni(ByVal p As Form, ByVal Ime As String)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(p, Ime), Button)
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>The grid's rows ("Ekran"), empty rows left out: the given columns joined; the window is closed.</summary>
    Private Shared Function VoTabela(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>
    ''' The viewer's rows ("Preview") on every page (one page a table: the report's, then its
    ''' subreports') that has the given columns, joined; the window is closed.
    ''' </summary>
    Private Shared Function VoPregled(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of String)
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            If Koloni.All(Function(k) Mreza.Columns.Contains(k)) Then
                Rez.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))))
            End If
            Strana += 1
        Loop
        Izv.Close()
        Return Rez.ToArray()
    End Function

    ''' <summary>Sets Konfig columns (name, value pairs; Nothing clears one) as a-konfigizm would.</summary>
    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", If(CObj(Pola(i + 1)), DBNull.Value))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>
    ''' a-vozila, van 404001 typed and "confirm and print": one copy, the title dialog answered with
    ''' confirmation number P-4041; the statement of conformity shows the van with its chassis and that
    ''' number, which is kept for it.
    ''' </summary>
    <Fact>
    Public Sub VoziloIzjavaZaSoobraznost()
        Dim Redovi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-vozila", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra_Art", "404001")
                Pritisni(m, "cmdPotvPec")
                Redovi = VoPregled("Sifra_Art", "BrSasija", "PotvrdaBr")
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.Izbor Then
                    f.DialogResult = DialogResult.Yes
                ElseIf TypeOf f Is WTrgP.NorrelorNaslovIzv Then
                    SqlStandIn.Kontrola(f, "txtPotvrda").Text = "P-4041"
                ElseIf TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                Else
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Equal("", String.Join("|", Poraki))
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_PecatiIzjava @Sifra_Art='404001'", Sql.Log())
        Assert.Equal({"404001 SAS404001 P-4041"}, Redovi)
    End Sub

    ''' <summary>
    ''' a-sostav-t's Pregled: the bills of material by colour in the grid, shirt 404010 in blue 404 with
    ''' 1.5 m of blue cloth and 6 white buttons.
    ''' </summary>
    <Fact>
    Public Sub SostavPoBoiPregled()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPelveLinSostav)(Poraki, SqlStandIn.Meni("a-sostav-t"),
            Sub(m)
                Pritisni(m, "cmdPreg")
                Redovi = VoTabela("Sifra_Art", "Sifra_Boja", "Sifra_Sur", "Sifra_Boja_Sur", "Kolic").Where(Function(r) r.StartsWith("404")).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"404010 404 404011 404 1.5", "404010 404 404012 405 6"}, Redovi.Select(Function(r) r.Replace(".0000", "").Replace("1.5000", "1.5")).ToArray())
    End Sub

    ''' <summary>
    ''' a-pec_rabnal with Konfig daliboivel D: work order 4/401 as "Nalog za proizvodstvo" lists its shirts
    ''' by size (4 and 6 at 400); "Potrebni surovini" with unit 4's stock: 15 m of blue cloth (20 in
    ''' stock) and 60 white buttons (none).
    ''' </summary>
    <Fact>
    Public Sub RabotenNalogPoBoiIVelicini()
        Dim Nalog As String() = Nothing, Surovini As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Konfig("daliboivel", "D")
        Try
            Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "4")
                    Vnesi(p, "txtBrNalog", "401")
                    Stikliraj(p, "optNalProizv", True)
                    Stikliraj(p, "btnPreview", True)
                    Pritisni(p, "cmdPrikazi")
                    Nalog = VoPregled("Sifra_Art", "Sifra_Boja", "Sifra_Velic", "Kolic", "Iznos")
                    Stikliraj(p, "optPotrebniSur", True)
                    Vnesi(p, "txtOrgEd2", "4")
                    Pritisni(p, "cmdPrikazi")
                    Surovini = VoPregled("Sifra_Art", "Sifra_Boja", "Kolic", "Zaliha")
                End Sub)
        Finally
            Konfig("daliboivel", Nothing)
        End Try
        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_RabNalDok_Od_StaRabNalBV @Sifra_OERab=4, @Broj_RabN=401", Sql.Log())
        Assert.Equal({"404010 404 4041 4.0000 1600", "404010 404 4042 6.0000 2400"}, Nalog)
        Assert.Equal({"404011 404 15 20", "404012 405 60 0"}, Surovini.Select(Function(r) r.Replace(".0000", "").Replace(".0", "")).ToArray())
    End Sub
End Class
