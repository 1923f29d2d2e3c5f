Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Escape on a report's grid ("Ekran") closes the grid and leaves WTrgP running;
''' a-devkalk's tabs each show their own page after a calculation is reopened.
''' </summary>
<Collection("WTrgP")>
Public Class GridEscTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    ''' <summary>The control that has the focus (inside the window's containers).</summary>
    Private Shared Function Aktivna(ByVal Ekran As Form) As Control
        Dim c As Control = Ekran.ActiveControl
        While TypeOf c Is ContainerControl AndAlso CType(c, ContainerControl).ActiveControl IsNot Nothing
            c = CType(c, ContainerControl).ActiveControl
        End While
        Return c
    End Function

    ''' <summary>
    ''' A key pressed and let go on the control that has the focus, as the message loop hands it
    ''' on: the press first to the form's key handling (ProcessCmdKey, ProcessDialogKey), then to
    ''' the control; the release waits in the queue while the press is handled.
    ''' </summary>
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Taster As Keys)
        Dim Pole As Control = If(Aktivna(Ekran), Ekran)
        Dim Dolu As Message = Message.Create(Pole.Handle, &H100, New IntPtr(Taster), IntPtr.Zero)
        Dim Gore As Message = Message.Create(Pole.Handle, &H101, New IntPtr(Taster), IntPtr.Zero)
        Ekran.BeginInvoke(Sub() If Not Pole.IsDisposed Then Pole.WindowTarget.OnMessage(Gore))
        If Pole.PreProcessControlMessage(Dolu) <> PreProcessControlState.MessageProcessed Then Pole.WindowTarget.OnMessage(Dolu)
        Application.DoEvents()
    End Sub

    ' a-kartart, unit 1, article 001001 (wtrg.sql's three items), Ekran: the grid window opens with
    ' its rows; Escape on it closes it, and the card's screen and WTrgP stay.
    <Fact>
    Public Sub EscapeJaZatvoraTabelata()
        Dim Otvorena As Boolean, Zatvorena As Boolean, Ostana As Boolean
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                Vnesi(p, "txtArt", "001001")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim dg As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Otvorena = Izv.Visible AndAlso CType(dg.BindingContext(dg.DataSource, dg.DataMember), CurrencyManager).Count > 0
                Pritisni(Izv, Keys.Escape)
                Zatvorena = Izv.IsDisposed AndAlso Not Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any()
                Ostana = Not p.IsDisposed AndAlso p.Visible
            End Sub)
        Assert.Empty(Poraki)
        Assert.True(Otvorena)
        Assert.True(Zatvorena)
        Assert.True(Ostana)
    End Sub

    ''' <summary>
    ''' Opens a screen from the menu and hands it to Akcija; the program's questions are answered
    ''' yes (its KopceDA) and message boxes are written down in Poraki and closed.
    ''' </summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f IsNot g AndAlso Not f.IsMdiChild).ToList().ForEach(
                        Sub(f)
                            Dim Da As Button = TryCast(f.GetType().GetProperty("KopceDA", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(f, Nothing), Button)
                            Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                            If Da IsNot Nothing Then Da.PerformClick() Else f.Close()
                        End Sub)
                    Odgovor.Start()
                    SqlStandIn.Meni(Kod)()
                    Dim Ekran As T = g.MdiChildren.OfType(Of T)().Single()
                    Try
                        Akcija(Ekran)
                    Finally
                        Ekran.Close()
                        Application.DoEvents()
                    End Try
                End Using
            End Sub))
    End Sub

    ' a-devkalk, calculation 11/132/1 (seed 99zz-grid.sql: its invoice on "m-devusl", its customs
    ' lines on "m-cardok") opened, then opened again as typed: the screen drops its document tabs and
    ' adds them anew. Each tab clicked then shows its own page and no other.
    <Fact>
    Public Sub KalkulacijaOtvorenaPovtornoPokazuvaSekojTab()
        Dim Vidlivi As New List(Of String)
        VoMaska(Of WTrgP.MaskDevKalk)("a-devkalk",
            Sub(e)
                Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(e, "MojTabCel"), TabControl)
                For Pati As Integer = 1 To 2
                    Tabovi.SelectedIndex = 0
                    Vnesi(e, "txtSifOE", "11")
                    Vnesi(e, "txtSifDok", "132")
                    Vnesi(e, "txtBrKalk", "1")
                Next
                For Each Strana As TabPage In Tabovi.TabPages
                    Tabovi.SelectedTab = Strana
                    Application.DoEvents()
                    Vidlivi.Add(Strana.Text & ":" & String.Join(",", Tabovi.TabPages.Cast(Of TabPage)().Where(Function(t) t.Visible).Select(Function(t) t.Text)))
                Next
            End Sub)
        Assert.Equal({"Devkalk:Devkalk", "Carb:Carb", "Zbirno:Zbirno", "Devusl:Devusl", "Cardok:Cardok", "Devmat:Devmat", "Domusl:Domusl"}, Vidlivi.ToArray())
    End Sub
End Class
