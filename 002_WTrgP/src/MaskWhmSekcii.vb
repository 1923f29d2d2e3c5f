' Maintains the sections for one OrgEd code. A header field takes the code, and a NasLstEd grid
' shows each section's ID, name and barcode plus an edit column. OdiVoNovRed writes each completed
' row through BazaWhmSekcii.AzStavka as the cursor leaves it, so ProveriStavki has nothing to
' collect. bBeseSolsalixID carries the row's ID from lstSostav_VoNovaRedica and
' txtSolsalixID_Izlez to that save. Typing D in the edit column opens MaskWhmSekcija for the row,
' and F12 in the ID column opens a frmMatic lookup.
Imports WTrgP.modPrv

Public Class MaskWhmSekcii

    Private WithEvents MoiSekcii As BazaWhmSekcii
    Private WithEvents txtSolsalixIme As StrTextBox
    Private WithEvents txtSolsalixBarkod As StrTextBox
    Private WithEvents txtEdit As StrTextBox
    Private WithEvents txtSolsalixID As StrTextBox
    Private WithEvents lstSostav As NasLstEd
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrg As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, False)
    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' A copy of the object's StavkiSolsalix, refilled each time the grid is redrawn.
    ''' </summary>
    Private Stavki() As Sekcii
    ''' <summary>
    ''' Despite the b prefix this is a String: the ID the current row held when the cursor entered
    ''' it, or else the first ID typed into a blank row.
    ''' </summary>
    Private bBeseSolsalixID As String

    ''' <summary>
    ''' The four cell editors are created here, before InitializeComponent, and are later handed to
    ''' the grid in NacrtajEkran.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaWhmSekcii, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost, False)

        txtSolsalixIme = New StrTextBox(40, , True)
        txtSolsalixID = New StrTextBox(15, , True)
        txtSolsalixBarkod = New StrTextBox(30, , True)
        txtEdit = New StrTextBox(1, "D ", True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MoiSekcii = LokObj
    End Sub

    ''' <summary>
    ''' Builds the header with the OrgEd code and then the grid with one blank row; row deletion is
    ''' off, so sections are only added or changed on this screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim iSir As Integer = 10

        Dim fontGridNum As New Font(TekProm.fontTekNum, iSir)
        Dim fontGridTr As New Font(TekProm.fontTek, iSir)
        GreskaProv.ContainerControl = Me

        '//////////planiraf forma
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 50)
        ZavrsiGroup(624)

        '//////////////noa lista
        NovBezGroup()
        lstSostav = New NasLstEd("sostav", 15, 70, 700, 370, Nothing, True, fontGridNum, fontGridTr)

        With lstSostav
            .PocniCrtanje()
            ' The id and edit columns get exit routines, txtSolsalixID_Izlez and txtEdit_Izlez.
            .DodajKolona("id", resTek.GetStrRob("m-sifra"), txtSolsalixID, 130, False, AddressOf txtSolsalixID_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("m-imesek"), txtSolsalixIme, 270, False)
            .DodajKolona("barkod", resTek.GetStrRob("m-barkod"), txtSolsalixBarkod, 200, False)
            .DodajKolona("edit", resTek.GetStrRob("m-edit"), txtEdit, 60, False, AddressOf txtEdit_Izlez)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            Me.DodajHandleri()
            .MozeBrisenjeRed = False

            .Pocni()
        End With

        Controls.AddRange(New Control() {lstSostav, txtSolsalixID, txtSolsalixIme, txtSolsalixBarkod, txtEdit})

        txtOrgEd.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtSolsalixID.Enter, AddressOf Pole_Enter1
        AddHandler txtSolsalixIme.Enter, AddressOf Pole_Enter1
        AddHandler txtSolsalixBarkod.Enter, AddressOf Pole_Enter1
        AddHandler txtEdit.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Grid callback on leaving a row. If a row has an ID but no name and the OrgEd code is set, it
    ''' shows the VnIme message and returns False without saving.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If txtSolsalixIme.Text.Trim = "" And txtSolsalixID.Text.Trim <> "" And txtOrgEd.Text <> "" Then
            Msg.Por("VnIme")
            Return False
        End If

        If txtSolsalixID.Text.Trim <> "" And txtSolsalixIme.Text.Trim <> "" And txtOrgEd.Text <> "" Then
            ' Each completed row is written as soon as the cursor leaves it, and bBeseSolsalixID, the
            ' ID recorded for the row, is passed alongside the typed one.
            BazaWhmSekcii.AzStavka(txtOrgEd.Text, txtSolsalixID.Text.Trim, txtSolsalixIme.Text, txtSolsalixBarkod.Text, bBeseSolsalixID)
        End If
        ' A fully blank row, or any row while the OrgEd code is empty, passes without a save.
        Return True
    End Function

    ''' <summary>
    ''' Records the ID of the row being entered; a new blank row records an empty ID, which
    ''' txtSolsalixID_Izlez later replaces.
    ''' </summary>
    Private Sub lstSostav_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstSostav.VoNovaRedica
        bBeseSolsalixID = txtSolsalixID.Text
    End Sub

    ''' <summary>
    ''' Puts the cursor on the OrgEd code and sets the length limits of the editors.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtSolsalixID.MaxLength = 15
        txtSolsalixIme.MaxLength = 40
        txtSolsalixBarkod.MaxLength = 30
        txtEdit.MaxLength = 2
    End Sub


    ''' <summary>
    ''' Reloads the object, redraws the grid from it and then focuses the OrgEd code if that field
    ''' is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiSekcii.Odnovo()
        MoiSekcii_DodeliOdObj()


        'postavi go fokusot
        If txtOrgEd.Visible And txtOrgEd.Enabled Then Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Draws one grid row per section with an empty edit cell, and then a blank row for new
    ''' entries.
    ''' </summary>
    Private Sub MoiSekcii_DodeliOdObj() Handles MoiSekcii.DodeliOdObj
        Dim I As Integer, UB As Integer
        Dim StavkaStr() As String

        With MoiSekcii
            ' An empty StavkiSolsalix (upper bound -1) leaves Stavki empty and skips the loop, so only
            ' the blank entry row is drawn.
            UB = UBound(.StavkiSolsalix)
            ReDim Stavki(UB)
            Array.Copy(.StavkiSolsalix, Stavki, UB + 1)
        End With

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()

        For I = 0 To UB
            ReDim StavkaStr(3)
            StavkaStr(0) = Stavki(I).SolsalixID
            StavkaStr(1) = Stavki(I).SolsalixIme
            StavkaStr(2) = Stavki(I).SolsalixBarkod
            StavkaStr(3) = ""
            lstSostav.DodajRedica(StavkaStr)
        Next

        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()            'ja napuni lista
        lstSostav.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim rez As Boolean

        rez = ProveriStavki()

        Return rez
    End Function

    ''' <summary>
    ''' Always True, because rows are saved one at a time in OdiVoNovRed.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus, as tracked by bGridAktiven.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim Opcii() As String

        ReDim Opcii(1)
        Opcii(0) = "a-orged"
        Opcii(1) = "a-pregorg"

        Return Opcii
    End Function

    ''' <summary>
    ''' When the ID recorded for the row is Nothing or blank, the typed ID becomes the recorded one.
    ''' Otherwise the entry ID is kept, so renaming row A1 to B2 saves B2 with A1 passed as the
    ''' previous ID.
    ''' </summary>
    Private Function txtSolsalixID_Izlez() As Boolean
        If txtSolsalixID.Text.Trim <> bBeseSolsalixID Then
        End If
        If bBeseSolsalixID Is Nothing OrElse bBeseSolsalixID.Trim = "" Then bBeseSolsalixID = txtSolsalixID.Text
        Return True
    End Function

    ''' <summary>
    ''' Only a D, in either case, opens the detail editor; any other entry stays as typed.
    ''' </summary>
    Private Function txtEdit_Izlez() As Boolean
        If txtEdit.Text.ToUpper = "D" Then DajMaskEdnaSolsalix()
        Return True
    End Function

    Private Sub DajMaskEdnaSolsalix()
        Dim tekSolsalix As New BazaWhmSekcija
        ' The detail editor receives the current OrgEd code and section ID.
        Dim OF1 As New MaskWhmSekcija(tekSolsalix, "a-sekkonf", txtOrgEd.Text, txtSolsalixID.Text)
        OF1.ShowDialog()
        ' Copy back the barcode set in the detail editor; it is written with the row when the
        ' cursor leaves it. The D is used up, so the editor opens once per D.
        txtSolsalixBarkod.Text = OF1.BarKod
        OF1.Dispose()
        txtEdit.Text = ""
    End Sub

    ''' <summary>
    ''' The OrgEd code reaches the object only once the field passes validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MoiSekcii.Sifra_Oe = txtOrgEd.Text
    End Sub

    ''' <summary>
    ''' F12 opens the frmMatic lookup for the current OrgEd code. A non-empty code it returns is put
    ''' into the ID cell, trimmed, and an Enter key is sent as if the user had pressed it.
    ''' </summary>
    Private Sub TxtSolsalixId_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSolsalixID.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim oMatic As New frmMatic("WHMSEKCIJA", txtOrgEd.Text, "S")
            oMatic.ShowDialog()
            ' Read before Dispose, while the dialog object is still live.
            Dim sif As String = oMatic.Sifra
            oMatic.Dispose()
            If sif <> "" Then
                txtSolsalixID.Text = sif.Trim
                SendKeys.Send(vbCr)

            End If
        End If
    End Sub
End Class
