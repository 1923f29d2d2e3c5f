''' <summary>
''' Main window. It holds the menus, the toolbar, the left menu panel, the printer box and the
''' status bar, and every screen opened from the menus is its MDI child. modPrv shows it with
''' ShowDialog, so the session lasts until it closes.
''' </summary>
Public Class mdiPrv

    ''' <summary>
    ''' The tiles. Alt+F11 in them asks for a new login and "00" confirmed closes the program.
    ''' </summary>
    Private WithEvents kvadr As MeniKvadr

    ''' <summary>
    ''' Handled in modPrv, which logs off and logs on again.
    ''' </summary>
    Public Event BaraPromenaUser()

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' SpecTitle (the T= argument) replaces the program name. The firm, the server and the
    ''' database follow.
    ''' </summary>
    Public Sub SrediNaslov()
        Dim Naslov As String
        If SpecTitle <> "" Then
            Naslov = SpecTitle
        Else
            Naslov = ResNasi.ResAboutDaj.GetStrRob("ime")
        End If
        If TekParam.KojaFirma <> "" Then Naslov &= " - " & TekParam.KojaFirma
        Naslov &= "  [" & ImeNaSQLServerot & " / " & ImeNaBazata & "]"
        Me.Text = Naslov
    End Sub

    ''' <summary>
    ''' True gives the left menu panel its width, but only while the left menu is active. False
    ''' hides it so a screen gets the whole width.
    ''' </summary>
    Public Sub LevPanelGolemina(ByVal Golem As Boolean)
        If Golem AndAlso MeniLevo.LevoAktivno Then
            pnlLevoPrv.Width = 210
            pnlLevoPrv.Visible = True
        Else
            pnlLevoPrv.Visible = False
        End If
    End Sub

    Private Sub mdiPrv_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The menus, the left menu and the tiles read the resolution when they size themselves.
        EkranParam.NajdiRezolucija()

        ' The MDI client must be in front, so it is laid out last and fills what the bars leave.
        For Each Kontr As Control In Me.Controls
            If TypeOf Kontr Is MdiClient Then Kontr.BringToFront() : AddHandler Kontr.Layout, AddressOf MdiKlient_Layout
        Next

        MeniMdi.MeniNacrtaj(Me)
        MeniToolBar.NacrtajToolBar(tlbPrv)
        PopolniPrinteri()

        MeniLevo.SetirajParam(TekProm.TipoviMaski.Gusta)
        LevPanelGolemina(True)

        AddHandler MeniAktSite.Kraj, AddressOf KrajOdMeni

        kvadr = New MeniKvadr(TekProm.TipoviMaski.Gusta, False)
        kvadr.MdiParent = Me
        kvadr.Show()
    End Sub

    ''' <summary>
    ''' The handler is shared, so it is taken off here; a later login builds a new main window.
    ''' </summary>
    Private Sub mdiPrv_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler MeniAktSite.Kraj, AddressOf KrajOdMeni
    End Sub

    ''' <summary>
    ''' The screen whose list the left panel took last here.
    ''' </summary>
    Private LevoOd As Form

    ''' <summary>
    ''' The MDI client lays out each time its front screen changes. Mono raises no Activated for a
    ''' screen entered by a click, nor for the one left in front when another closes, so the left
    ''' panel takes the active screen's list (the tiles' own for the tiles) here.
    ''' </summary>
    Private Sub MdiKlient_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs)
        If ActiveMdiChild Is LevoOd Then Exit Sub
        LevoOd = ActiveMdiChild
        If TypeOf LevoOd Is EkranOpst Then CType(LevoOd, EkranOpst).PrikaziMeniLevo()
        If LevoOd Is kvadr Then kvadr.MeniKvadr_Enter(kvadr, EventArgs.Empty)
    End Sub

    Private Sub KrajOdMeni()
        Me.Close()
    End Sub

    Private Sub kvadr_Kraj() Handles kvadr.Kraj
        Me.Close()
    End Sub

    Private Sub kvadr_PromeniUser() Handles kvadr.PromeniUser
        RaiseEvent BaraPromenaUser()
    End Sub

#Region " Printeri "
    ''' <summary>
    ''' The reports print to the printer and paper chosen here. Without printers the list stays
    ''' empty and the reports use their own choice.
    ''' </summary>
    Private Sub PopolniPrinteri()
        lstPrinteri.Items.Clear()
        Try
            For Each ImePrn As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                lstPrinteri.Items.Add(ImePrn)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lstPrinteri_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPrinteri.SelectedIndexChanged
        Try
            UnvFunkcii.PopolniPaperSizes(lstPapers, lstPrinteri.Text.Trim)
        Catch ex As Exception
            UnvFunkcii.IsprazniPaperSizes(lstPapers)
        End Try
    End Sub

    ''' <summary>
    ''' MeniLevo clears the printer when it closes the box; the paper goes with it.
    ''' </summary>
    Private Sub lstPrinteri_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPrinteri.TextChanged
        If lstPrinteri.Text.Trim = "" Then UnvFunkcii.IsprazniPaperSizes(lstPapers)
    End Sub
#End Region

End Class
