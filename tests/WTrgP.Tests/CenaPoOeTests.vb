' Checks, through the menu as a user would, that a price change made in unit 1 shows in unit 1's
' stock and composition reports while unit 49 keeps the article's own price. VoMaska logs in
' through the shared fixture and starts a timer that answers or closes any extra top-level window.
' It then opens the MDI screen for a menu code, runs the test's action on it, and afterwards
' closes that screen and every report window. Vnesi and Klikni focus a control and pump messages,
' so the screen's handlers run as they would for a user. Results are gathered into lists and
' checked at the end against each other and against the fixture's SQL log.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' A price change holds for the unit it was made in; the readers of a unit's current
''' price give that unit's price (its newest change, else the article's own price).
''' </summary>
<Collection("WTrgP")>
Public Class CenaPoOeTests
    ''' <summary>
    ''' Fixture shared by the "WTrgP" collection; it gives login, menu actions, control lookup and
    ''' the log of executed SQL.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Text of each dialog the timer answered, in the order seen.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Opens the menu code's screen and runs Akcija on it; the program's questions are answered "Da".</summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        ' Zapocni takes two empty strings, a filler for the login form and the body run with the
        ' main form g; the test fails unless it returns True.
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' A Windows Forms timer ticks on the UI thread, so it also fires while the screen
                ' shows a modal dialog or calls DoEvents; Using disposes it when the body ends.
                Using Odgovor As New Timer With {.Interval = 100}
                    ' Picks visible top-level forms other than the main window and report windows,
                    ' that is the program's dialogs; report windows are left open because the
                    ' action reads them.
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = Nothing
                            Try
                                ' A form without that button can make Kontrola throw
                                ' NullReferenceException; Da then stays Nothing and the form is
                                ' closed instead.
                                Da = TryCast(SqlStandIn.Kontrola(f, "KopceDA"), Button)
                            Catch ex As NullReferenceException
                            End Try
                            Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    ' Started before the menu action because opening the screen can already raise
                    ' a dialog.
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    ' Single throws unless exactly one MDI child of type T is open.
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        ' Runs even when the action fails, so the next VoMaska call finds no
                        ' leftover screen or report window.
                        Ekran.Close()
                        Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList().ForEach(Sub(f) f.Close())
                        Application.DoEvents()
                    End Try
                End Using
            End Sub))
    End Sub

    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String)
        Dim k As Control = SqlStandIn.Kontrola(Ekran, Pole)
        ' Focus first and SelectNextControl after the text, so the field's leave and validation
        ' handlers run as on a Tab key.
        k.Focus()
        Application.DoEvents()
        k.Text = Tekst
        Ekran.SelectNextControl(k, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        Dim b As Button = CType(SqlStandIn.Kontrola(Ekran, Kopce), Button)
        b.Focus()
        Application.DoEvents()
        b.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' a-promcen in the workstation's unit 1: flour 001001 to 58.50. Unit 1's a-tekzal and a-sostart
    ''' then give 58.5, unit 49's keep the article's own price 55.
    ''' </summary>
    <Fact>
    Public Sub PromenaNaCenaVaziZaSvojataEdinica()
        VoMaska(Of WTrgP.ObrPromCena)("a-promcen",
            Sub(e)
                CType(SqlStandIn.Kontrola(e, "chKasa"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(e, "chKasaAPT5"), CheckBox).Checked = False
                Vnesi(e, "txtSifArt", "001001")
                Vnesi(e, "txtNovaCena", "58.50")
                Klikni(e, "cmdObrabotka")
            End Sub)
        Dim Zaliha As New List(Of String)
        ' Each unit gets a fresh a-tekzal screen; its matching rows are appended as "unit price".
        For Each Oe As String In {"1", "49"}
            VoMaska(Of WTrgP.PodgZalPoOE)("a-tekzal",
                Sub(p)
                    Vnesi(p, "txtOrgEd", Oe)
                    CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                    Klikni(p, "cmdPrikazi")
                    Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                    Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    ' Val drops trailing zeros: a Cena of 58.50 gives "58.50" in invariant text,
                    ' Val makes it 58.5, and the entry is "1 58.5".
                    Zaliha.AddRange(Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                        Where(Function(r) CStr(r.Cells("Sifra_Art").Value) = "001001").
                        Select(Function(r) Oe & " " & Val(Convert.ToString(r.Cells("Cena").Value, Globalization.CultureInfo.InvariantCulture))))
                End Sub)
        Next
        Dim Site As New List(Of String)
        VoMaska(Of WTrgP.PodgSostArt)("a-sostart",
            Sub(p)
                ' An empty unit makes the report cover all units; only units 1 and 49 are kept
                ' below.
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = ""
                SqlStandIn.Kontrola(p, "txtSifArt").Text = "001001"
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                For Each r As ListViewItem In CType(SqlStandIn.Kontrola(p, "lstStavki"), ListView).Items
                    If r.SubItems(1).Text = "1" OrElse r.SubItems(1).Text = "49" Then Site.Add(r.SubItems(1).Text & " " & r.SubItems(3).Text)
                Next
            End Sub)
        ' The price shows up in the log as 58.5, not as the 58.50 that was typed.
        Assert.Contains("EXEC sp_902 @Sifra_oe=1, @Sifra_art='001001', @KrCena=58.5", Sql.Log())
        ' Order follows the loop, so unit 1 must come first.
        Assert.Equal({"1 58.5", "49 55"}, Zaliha)
        Assert.Equal({"1 58.5", "49 55"}, Site)
    End Sub

End Class
