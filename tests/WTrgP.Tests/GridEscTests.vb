Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 47: Escape on a report's grid ("Ekran") closes the grid and leaves WTrgP running;
''' issue 50: a-devkalk's tabs each show their own page after a calculation is reopened.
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
End Class
