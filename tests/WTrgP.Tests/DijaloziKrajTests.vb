Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' A record screen shown as a dialog and closed with Kraj: the section editor of
''' a-sekkonf and the location editor of a-lokkonf, opened by D in a grid row's Edit cell.
''' </summary>
<Collection("WTrgP")>
Public Class DijaloziKrajTests
    Private ReadOnly Sql As SqlStandIn

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Starts the program, opens the grid screen Kod for unit 1, types D in row 1's Edit cell and
    ''' leaves it with Tab. Each editor (of type T) that comes up is closed with its Kraj, the question about
    ''' unsaved changes answered "Vo red" (the texts of the questions go to Prasanja). Then Akcija
    ''' runs on the grid screen. Returns how many times the editor came up.
    ''' </summary>
    Private Function KrajVoUrednikot(Of T As Form)(ByVal Kod As String, ByVal Prasanja As List(Of String), ByVal Akcija As Action(Of Form)) As Integer
        Dim Urednici As Integer = 0
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Videni As New List(Of Form)
                Dim Novi = Function(Tip As Type) Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not Videni.Contains(f) AndAlso Tip.IsInstanceOfType(f)).ToList()
                ' Two timers: the question comes up while the editor's Kraj is still running.
                Using ZaUrednik As New Timer With {.Interval = 200}, ZaPrasanje As New Timer With {.Interval = 200}
                    AddHandler ZaUrednik.Tick, Sub() Novi(GetType(T)).ForEach(Sub(f)
                                                                                 Videni.Add(f)
                                                                                 Urednici += 1
                                                                                 CType(SqlStandIn.Kontrola(f, "cmdKraj"), Button).PerformClick()
                                                                             End Sub)
                    AddHandler ZaPrasanje.Tick, Sub() Novi(GetType(WTrgP.MsgKraj)).ForEach(Sub(f)
                                                                                              Videni.Add(f)
                                                                                              Prasanja.Add(CObj(f).Poraka)
                                                                                              CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                                                                                          End Sub)
                    ZaUrednik.Start() : ZaPrasanje.Start()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                    Dim OrgEd As Control = SqlStandIn.Kontrola(m, "txtOrgEd")
                    OrgEd.Focus()
                    OrgEd.Text = "1"
                    m.SelectNextControl(OrgEd, True, True, True, True)
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd)
                    Lista.OdiNaRedicaKolona(1, "edit")
                    Dim Edit As Control = SqlStandIn.Kontrola(m, "txtEdit")
                    Edit.Text = "D"
                    m.SelectNextControl(Edit, True, True, True, True)
                    Akcija(m)
                    m.Close()
                End Using
            End Sub)
        Assert.True(Glaven)
        Return Urednici
    End Function

    <Fact>
    Public Sub SekcijaZatvorenaSoKrajGoVrakaEkranot()
        Dim Prasanja As New List(Of String), Red As Integer = -1
        Dim Urednici As Integer = KrajVoUrednikot(Of WTrgP.MaskWhmSekcija)("a-sekkonf", Prasanja,
            Sub(m)
                ' A click into row 2 of the sections grid, through the X server as a mouse gives it.
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd)
                Dim Kelija As Drawing.Rectangle = Lista.Items(1).SubItems(2).Bounds
                Klikni(Lista.PointToScreen(New Drawing.Point(Kelija.X + Kelija.Width \ 2, Kelija.Y + Kelija.Height \ 2)))
                Dim Kraj As Date = Date.Now.AddSeconds(30)
                Do While Lista.TekRed <> 1 AndAlso Date.Now < Kraj
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop
                Red = Lista.TekRed
            End Sub)
        ' The editor asked once about its unsaved changes, closed, and came up once for the one D;
        ' the grid took the click (before, every window stayed disabled).
        Assert.Single(Prasanja)
        Assert.Equal(1, Urednici)
        Assert.Equal(1, Red)
    End Sub

    ''' <summary>
    ''' a-sekkonf's editor (unit 1, D in row 1's Edit cell, Tab), a click into the
    ''' Opis and " XYZ" typed after it, then Kraj answered Ne: the editor stays open with what was
    ''' typed. Then Kraj again, answered Vo red, closes it.
    ''' </summary>
    <Fact>
    Public Sub SekcijaSoIzmenaKrajNeGoOstavaVnesenoto()
        Dim Prasanja As New List(Of String), PoNe As String = Nothing, OtvorenPoNe As Boolean = False
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Cekor As Integer = 0, Tik As Integer = 0, Videni As New List(Of Form)
                Using ZaUrednik As New Timer With {.Interval = 200}, ZaPrasanje As New Timer With {.Interval = 200}
                    AddHandler ZaUrednik.Tick,
                        Sub()
                            Dim Urednik As Form = Application.OpenForms.OfType(Of WTrgP.MaskWhmSekcija)().FirstOrDefault(Function(f) f.Visible)
                            If Urednik Is Nothing OrElse Cekor <> 0 Then Return
                            Dim Opis = CType(SqlStandIn.Kontrola(Urednik, "txtSolsalixOpis"), TextBox)
                            Dim Kraj = CType(SqlStandIn.Kontrola(Urednik, "cmdKraj"), Button)
                            If Opis.Focused AndAlso Not Opis.ReadOnly Then
                                Cekor = 1
                                Opis.SelectionStart = Opis.TextLength
                                Opis.SelectedText = " XYZ"
                                Kraj.PerformClick()
                                PoNe = Opis.Text
                                OtvorenPoNe = Urednik.Visible AndAlso Not Urednik.IsDisposed
                                If OtvorenPoNe Then Kraj.PerformClick()
                            ElseIf Tik Mod 10 = 0 Then
                                ' A click into the Opis, through the X server as a mouse gives it
                                ' (again every 2 s until the field has the focus and is open).
                                Klikni(Opis.PointToScreen(New Drawing.Point(Opis.Width \ 2, Opis.Height \ 2)))
                            End If
                            Tik += 1
                        End Sub
                    ' The first question is answered Ne, any later one Vo red.
                    AddHandler ZaPrasanje.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.MsgKraj)().Where(Function(f) f.Visible AndAlso Not Videni.Contains(f)).ToList().ForEach(
                        Sub(f)
                            Videni.Add(f)
                            Prasanja.Add(CObj(f).Poraka)
                            CType(SqlStandIn.Kontrola(f, If(Prasanja.Count = 1, "KopceNE", "KopceDA")), Button).PerformClick()
                        End Sub)
                    ZaUrednik.Start() : ZaPrasanje.Start()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-sekkonf", "", "", "", Nothing, Nothing)
                    Dim OrgEd As Control = SqlStandIn.Kontrola(m, "txtOrgEd")
                    OrgEd.Focus()
                    OrgEd.Text = "1"
                    m.SelectNextControl(OrgEd, True, True, True, True)
                    CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "edit")
                    Dim Edit As Control = SqlStandIn.Kontrola(m, "txtEdit")
                    Edit.Text = "D"
                    m.SelectNextControl(Edit, True, True, True, True)
                    m.Close()
                End Using
            End Sub)
        Assert.True(Glaven)
        ' Asked after the first Kraj (answered Ne) and after the second (Vo red); after Ne the editor
        ' was open and kept the text typed (before, the record was loaded again: the Opis empty).
        Assert.Equal(2, Prasanja.Count)
        Assert.True(OtvorenPoNe)
        Assert.Equal(" XYZ", PoNe)
    End Sub

    <Fact>
    Public Sub LokacijaZatvorenaSoKrajGiVrakaBarkodotISekcijata()
        Dim Prasanja As New List(Of String), Vrateno As String = Nothing
        KrajVoUrednikot(Of WTrgP.MaskWhmLokacija)("a-lokkonf", Prasanja,
            Sub(m) Vrateno = SqlStandIn.Kontrola(m, "txtLokacBarkod").Text & "|" & SqlStandIn.Kontrola(m, "txtSolsalixId").Text)
        ' Row 1 (A-01) keeps the barcode and section the editor showed.
        Assert.Single(Prasanja)
        Assert.Equal("2100000000019|A", Vrateno)
    End Sub

    <Fact>
    Public Sub LokacijaZapisanaPaZatvorenaSoKrajGiVrakaZapisanite()
        ' In row A-02's editor a new description and barcode are typed and saved
        ' (Zapisi, cmdPotv), which resets the editor; then Kraj, and the row is left for row 1.
        Dim Poraki As New List(Of String), Vrateno As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskWhmLokacija)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-lokkonf", "", "", "", Nothing, Nothing)
                Dim OrgEd As Control = SqlStandIn.Kontrola(m, "txtOrgEd")
                OrgEd.Focus()
                OrgEd.Text = "1"
                m.SelectNextControl(OrgEd, True, True, True, True)
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(2, "edit")
                Dim Edit As Control = SqlStandIn.Kontrola(m, "txtEdit")
                Edit.Text = "D"
                m.SelectNextControl(Edit, True, True, True, True)
                Vrateno = SqlStandIn.Kontrola(m, "txtLokacBarkod").Text & "|" & SqlStandIn.Kontrola(m, "txtSolsalixId").Text
                Lista.OdiNaRedicaKolona(1, "lokcid")
                m.Close()
            End Sub,
            Sub(d)
                For Each Pole In {"txtLokacOpis|Opis lok 2", "txtLokacBarkod|2100000000637"}
                    Dim Kontr As Control = SqlStandIn.Kontrola(d, Pole.Split("|"c)(0))
                    Kontr.Focus()
                    Kontr.Text = Pole.Split("|"c)(1)
                    d.SelectNextControl(Kontr, True, True, True, True)
                Next
                d.ActiveControl = SqlStandIn.Kontrola(d, "cmdPotv")
                CType(SqlStandIn.Kontrola(d, "cmdPotv"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(d, "cmdKraj"), Button).PerformClick()
            End Sub)
        ' The save reached the database; the row shows the barcode and section saved, and leaving
        ' it asks nothing (before, both came back blank and "Vn bar kod" was shown).
        Assert.Contains(Sql.Log().Split({vbLf}, StringSplitOptions.None), Function(l) l.Contains("EXEC sp_IzmeniWhmLokacija ") AndAlso l.Contains("@Lokac_ID='A-02'") AndAlso l.Contains("@Lokac_BarKod='2100000000637'") AndAlso l.Contains("@Lokac_Opis='Opis lok 2'"))
        Assert.Equal("2100000000637|A", Vrateno)
        Assert.Empty(Poraki)
    End Sub

    <StructLayout(LayoutKind.Explicit, Size:=192)>
    Private Structure XButtonEvent
        <FieldOffset(0)> Public Type As Integer
        <FieldOffset(16)> Public SendEvent As Integer
        <FieldOffset(24)> Public Display As IntPtr
        <FieldOffset(32)> Public Window As IntPtr
        <FieldOffset(40)> Public Root As IntPtr
        <FieldOffset(64)> Public X As Integer
        <FieldOffset(68)> Public Y As Integer
        <FieldOffset(72)> Public XRoot As Integer
        <FieldOffset(76)> Public YRoot As Integer
        <FieldOffset(80)> Public State As UInteger
        <FieldOffset(84)> Public Button As UInteger
        <FieldOffset(88)> Public SameScreen As Integer
    End Structure

    <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(ByVal Ime As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XDefaultRootWindow(ByVal d As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XTranslateCoordinates(ByVal d As IntPtr, ByVal Od As IntPtr, ByVal Vo As IntPtr, ByVal x As Integer, ByVal y As Integer, ByRef VoX As Integer, ByRef VoY As Integer, ByRef Dete As IntPtr) As Boolean
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XSendEvent(ByVal d As IntPtr, ByVal w As IntPtr, ByVal Siri As Boolean, ByVal Maska As IntPtr, ByRef e As XButtonEvent) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XWarpPointer(ByVal d As IntPtr, ByVal Od As IntPtr, ByVal Vo As IntPtr, ByVal OdX As Integer, ByVal OdY As Integer, ByVal OdS As UInteger, ByVal OdV As UInteger, ByVal x As Integer, ByVal y As Integer) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XFlush(ByVal d As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(ByVal d As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Moves the pointer to a point of the screen and presses and releases the left button there:
    ''' the events go to the innermost window at the point, as the X server sends a mouse's.
    ''' </summary>
    Private Shared Sub Klikni(ByVal Tocka As Drawing.Point)
        Dim d As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim Koren As IntPtr = XDefaultRootWindow(d)
        Dim w As IntPtr = Koren, x As Integer = Tocka.X, y As Integer = Tocka.Y, Dete As IntPtr
        Do
            XTranslateCoordinates(d, Koren, w, Tocka.X, Tocka.Y, x, y, Dete)
            If Dete = IntPtr.Zero Then Exit Do
            w = Dete
        Loop
        XWarpPointer(d, IntPtr.Zero, Koren, 0, 0, 0, 0, Tocka.X, Tocka.Y)
        ' ButtonPress (4) and ButtonRelease (5), button 1; the release carries Button1Mask.
        For Each Nastan As Integer In {4, 5}
            Dim e As New XButtonEvent With {.Type = Nastan, .Display = d, .Window = w, .Root = Koren, .X = x, .Y = y,
                .XRoot = Tocka.X, .YRoot = Tocka.Y, .Button = 1, .SameScreen = 1, .State = If(Nastan = 5, &H100UI, 0UI)}
            XSendEvent(d, w, True, New IntPtr(If(Nastan = 4, 4, 8)), e)
        Next
        XFlush(d)
        XCloseDisplay(d)
    End Sub
End Class
