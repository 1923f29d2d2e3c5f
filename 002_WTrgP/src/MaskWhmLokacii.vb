' Shows the storage locations of one organizational unit in an editable grid with columns for
' code, name, barcode, section id and an edit flag. MoiLokacii raises DodeliOdObj to refill the
' grid from its StavkiLokac array, and OdPocetok also runs that refill directly after resetting
' the object. Each time the grid leaves a row, OdiVoNovRed checks the cells and, when all five
' values are filled, passes them to BazaWhmLokacii.AzStavka with the code the row had on entry.
' Typing D in the edit column opens a single-location dialog, and F12 in the code or section cell
' opens a picker.
Imports WTrgP.NasMessageBox

Public Class MaskWhmLokacii

#Region " Variable Declaration"

    Private WithEvents txtEdit As StrTextBox               'Policata za edit
    Private WithEvents MoiLokacii As BazaWhmLokacii        'Paralelen obj so maticnata klasa
    Private WithEvents txtLokacIme As StrTextBox           'Opisni polinja za lokacija
    Private WithEvents txtSolsalixId As StrTextBox
    Private WithEvents txtLokacID As StrTextBox
    Private WithEvents txtLokacBarkod As StrTextBox

    Private WithEvents lstSostav As NasLstEd       'Lista za vnesuvanje i ispravka na shif i iminja na lokac

    Private WithEvents txtOrgEd As TugaSifra      'Tekovna organiz.edinica

    ''' <summary>
    ''' True while a grid cell editor has focus and False once the unit field gets focus;
    ''' MozePreviewNavig reads it to turn preview navigation off during grid editing.
    ''' </summary>
    Private bGridAktiven As Boolean = False  'Dali e aktiven-vo fokus grid-ot
    Private GreskaProv As New ErrorProvider   'Kontrola za prikazuvanje greski
    Private lblOrgEd As New Label  'Labela za opis tekovna organizaciona edinica
    Private lblImeOrg As New Label  'Labela za opis tekovna organizaciona edinica
    Private grboxOsn As GroupBox  'Groupbox za Tekovna organizaciona ed-ca

    ''' <summary>
    ''' Local copy of MoiLokacii.StavkiLokac, rebuilt on every refill and used only to build the
    ''' grid rows.
    ''' </summary>
    Dim Stavki() As Lokacii
    ''' <summary>
    ''' Location code the current row had when the grid entered it, so AzStavka gets both the
    ''' previous and the current code; txtLokacID_Izlez fills it only while it is still empty.
    ''' </summary>
    Dim bBeseLokacID As String

#End Region

#Region " Constructor of Mask"

    ''' <summary>
    ''' The cell editors are created here, before InitializeComponent, and are placed into grid
    ''' columns later by NacrtajEkran; the widths given to the first four (40, 30, 30, 15) match the
    ''' MaxLength values set in DrugoLoad.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaWhmLokacii, ByVal AktMoznost As String)

        MyBase.New(LokObj, False, AktMoznost, False)

        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, False)
        grboxOsn = New GroupBox
        txtLokacIme = New StrTextBox(40, "", True, Nothing)
        txtLokacID = New StrTextBox(30, "", True, Nothing)
        txtLokacBarkod = New StrTextBox(30, "", True, Nothing)
        txtSolsalixId = New StrTextBox(15, "", True, Nothing)
        txtEdit = New StrTextBox(1, "D ", True, Nothing)

        'Povikaj InitializeComponent
        InitializeComponent()

        'Na sekoja maska ja setiraj referencata na BAZA objekt
        MoiLokacii = LokObj
    End Sub

#End Region

#Region "Koga go napravi dizajnot na formata"

    ''' <summary>
    ''' Draws the unit group box first and then the grid; the five columns take 65+270+150+135+40 =
    ''' 660 of the grid's 700 pixel width.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        'Setiraj font
        Dim intPromena As Integer = 10
        Dim Font1 As Font
        Dim Font2 As Font

        Font1 = New Font(TekProm.fontTekNum, intPromena)
        Font2 = New Font(TekProm.fontTek, intPromena)

        GreskaProv.ContainerControl = Me

        'POSTAVI KONSTANTA so MeniL  v str, 790 pix sirina
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        'Setiraj bez skrolovi dodeka se crta ekranot
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Dodadi label za organizaciona edinica
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 50)
        ZavrsiGroup(624)
        NovBezGroup()

        'Dodadi ja listata za lokacii
        lstSostav = New NasLstEd("sostav", 15, 70, 700, 370, Nothing, True, Font1, Font2)

        With lstSostav
            .PocniCrtanje()

            ' Only the code and edit columns get exit callbacks; the other three columns are plain
            ' text cells.
            .DodajKolona("lokcid", modPrv.resTek.GetStrRob("m-sifra"), CType(txtLokacID, OpstTextBox), 65, False, AddressOf txtLokacID_Izlez)
            .DodajKolona("ime", modPrv.resTek.GetStrRob("m-imelok"), CType(txtLokacIme, OpstTextBox), 270, False, Nothing)
            .DodajKolona("barkod", modPrv.resTek.GetStrRob("m-barkod"), CType(txtLokacBarkod, OpstTextBox), 150, False, Nothing)
            .DodajKolona("sekcid", modPrv.resTek.GetStrRob("m-sekcid"), CType(txtSolsalixId, OpstTextBox), 135, False, Nothing)
            .DodajKolona("edit", modPrv.resTek.GetStrRob("m-edit"), CType(txtEdit, OpstTextBox), 40, False, AddressOf txtEdit_Izlez)
            .DodajRedica()

            .ZavrsiCrtanje()

            ' The row-change callback is registered after ZavrsiCrtanje, so each later move to
            ' another row passes through OdiVoNovRed, which can veto it.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))

            DodajHandleri()

            ' Rows cannot be deleted from this grid, so locations can only be added or changed
            ' here.
            .MozeBrisenjeRed = False
            .Pocni()

        End With
        ' The cell editors are also added to the form's own Controls, next to the grid that uses
        ' them.
        Me.Controls.AddRange(New Control() {lstSostav, txtLokacID, txtLokacIme, txtLokacBarkod, txtSolsalixId, txtEdit})

        'Dodadi ja tekovnata organiz.edinica
        txtOrgEd.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Entering the unit field clears bGridAktiven, and entering any of the five cell editors sets
    ''' it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtLokacID.Enter, AddressOf Pole_Enter1
        AddHandler txtLokacIme.Enter, AddressOf Pole_Enter1
        AddHandler txtLokacBarkod.Enter, AddressOf Pole_Enter1
        AddHandler txtSolsalixId.Enter, AddressOf Pole_Enter1
        AddHandler txtEdit.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returning False keeps the grid on the current row. A row with code, section, barcode and
    ''' unit but no name is stopped with the VnIme message. For example, code A1, name empty,
    ''' barcode 123, section S1 and unit 01 stops the move. A fully blank row, or one missing its
    ''' code, passes without being saved.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        'Handler-rutina za prebacuvanje vo nov red od L
        If txtLokacIme.Text.Trim() = "" AndAlso txtLokacID.Text.Trim() <> "" AndAlso txtSolsalixId.Text.Trim() <> "" AndAlso txtLokacBarkod.Text.Trim() <> "" AndAlso txtOrgEd.Text <> "" Then
            Msg.Por("VnIme")
            Return False
        End If

        ' The barcode is compared untrimmed here, so an all-space barcode does not stop the move,
        ' while the save check below trims it and skips that row.
        If txtLokacBarkod.Text = "" AndAlso txtLokacID.Text.Trim() <> "" AndAlso txtSolsalixId.Text.Trim() <> "" AndAlso txtLokacIme.Text.Trim() <> "" AndAlso txtOrgEd.Text <> "" Then
            Msg.Por("VnBarKod")
            Return False
        End If

        If txtLokacID.Text.Trim() <> "" AndAlso txtLokacIme.Text.Trim() <> "" AndAlso txtLokacBarkod.Text.Trim() <> "" AndAlso txtSolsalixId.Text.Trim() <> "" AndAlso txtOrgEd.Text <> "" Then
            ' Called on the class rather than on MoiLokacii; code and name go untrimmed, section
            ' and barcode go trimmed, and bBeseLokacID is the code the row had before editing.
            BazaWhmLokacii.AzStavka(txtOrgEd.Text, txtSolsalixId.Text.Trim(), txtLokacID.Text, txtLokacIme.Text, txtLokacBarkod.Text.Trim(), bBeseLokacID)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs when a row is entered, before any edit, so AzStavka can tell which stored code the row
    ''' started from.
    ''' </summary>
    Private Sub lstSostav_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstSostav.VoNovaRedica
        'Zapamti vo promenliva pred edit daj tekovna vrednost
        bBeseLokacID = txtLokacID.Text
    End Sub
#End Region

#Region "Koga go kreiraj formata i stavi gi pocetnite vrednosti"

    Protected Overrides Sub DrugoLoad()
        'Ova sledi posle onoj sto se napravi pri Crtanje na ekranot 

        'Setiraj ja aktivna kontrolata
        Me.ActiveControl = txtOrgEd

        'Setiraj go max-brojot na kareteri za policata-koi mozat da se vnesat
        txtLokacID.MaxLength = 30
        txtLokacIme.MaxLength = 40
        txtLokacBarkod.MaxLength = 30
        txtSolsalixId.MaxLength = 15
        txtEdit.MaxLength = 2
    End Sub

    ''' <summary>
    ''' The refill is called directly here because it is also the DodeliOdObj handler. Focus moves
    ''' to the unit field only when it can take focus.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        'Pocetok na maskata-setiranje default vrednosti-Nov zapis
        MoiLokacii.Odnovo()

        MoiLokacii_DodeliOdObj()

        If txtOrgEd.Visible = True And txtOrgEd.Enabled = True Then
            Me.ActiveControl = txtOrgEd
        End If

    End Sub

    ''' <summary>
    ''' Beg is never assigned, so it stays 0 and the loop covers every element. For example, three
    ''' stored locations give UBound 2, rows 0 to 2, and one empty row for new input. An empty array
    ''' gives UBound -1, so only the empty row appears. Each row's edit cell starts blank.
    ''' </summary>
    Private Sub MoiLokacii_DodeliOdObj() Handles MoiLokacii.DodeliOdObj
        'Dodeli vo masiv Stavki podatoci od lista objekti

        Dim i, Beg, MaxRed As Integer

        With MoiLokacii
            MaxRed = UBound(.StavkiLokac)
            ReDim Stavki(MaxRed)

            Array.Copy(.StavkiLokac, Stavki, MaxRed + 1)
        End With

        With lstSostav
            Dim StrArr() As String
            .PocniCrtanje()
            .BrisiLista()

            For i = Beg To MaxRed

                StrArr = New String() {Stavki(i).LokacID, Stavki(i).LokacIme, Stavki(i).LokacBarKod, Stavki(i).SolsalixId, ""}

                .DodajRedica(StrArr)
            Next
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub

#End Region

#Region " Koga kliknuvme na OK kopce"
    ''' <summary>
    ''' The OK check passes whenever ProveriStavki does, and that function returns True in every
    ''' case.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bStavki As Boolean

        bStavki = ProveriStavki()

        Return bStavki

    End Function

    Private Function ProveriStavki() As Boolean
        Return True
    End Function

#End Region

#Region " Navigacija po maski, Cancel kopce i Izgled - megju masken i ekranot"

    ''' <summary>
    ''' Record navigation buttons are off and preview is on; the preview navigation below is refused
    ''' while a grid cell has focus.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False

        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim arrLevo() As String

        arrLevo = New String() {"a-orged", "a-pregorg"}
        Return arrLevo
    End Function

    ''' <summary>
    ''' VoNovaRedica already stores the code on row entry, so this matters mainly for a row entered
    ''' with an empty code, such as the trailing new row.
    ''' </summary>
    Private Function txtLokacID_Izlez() As Boolean

        ' Leaving the code column records the current text only when no code was remembered for the row.
        If bBeseLokacID = "" Then bBeseLokacID = txtLokacID.Text

        Return True
    End Function

    ''' <summary>
    ''' D is matched regardless of case; any other value leaves the row as it is.
    ''' </summary>
    Private Function txtEdit_Izlez() As Boolean
        If txtEdit.Text.ToUpper = "D" Then
            DajMaskEdnaLokac()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each call builds a fresh BazaWhmLokacija and passes the trimmed unit and location code, so
    ''' the dialog opens on the row's current location.
    ''' </summary>
    Private Sub DajMaskEdnaLokac()

        Dim TmpLokac As New BazaWhmLokacija
        Dim MojaMaska As New MaskWhmLokacija(TmpLokac, "a-lokkonf", txtOrgEd.Text.Trim(), txtLokacID.Text.Trim())

        MojaMaska.ShowDialog()
        ' After the dialog closes, its barcode and section replace whatever was typed in the row;
        ' the D is used up, so the editor opens once per D.
        txtLokacBarkod.Text = MojaMaska.BarKod
        txtSolsalixId.Text = MojaMaska.SolsalixId
        MojaMaska.Dispose()
        txtEdit.Text = ""

    End Sub

    ''' <summary>
    ''' The unit code reaches MoiLokacii only after the field passes validation, not on each
    ''' keystroke.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MoiLokacii.Sifra_Oe = txtOrgEd.Text
    End Sub

#End Region

    ''' <summary>
    ''' F12 opens the location picker for the current unit. A non-empty choice replaces the cell and
    ''' sends Enter as if typed, moving on from the cell; an empty choice leaves the cell unchanged.
    ''' </summary>
    Private Sub TxtLokacId_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLokacID.KeyDown
        Dim strSif As String
        If e.KeyCode = System.Windows.Forms.Keys.F12 Then
            Dim fr As New frmMatic("WHMLOKACIJA", txtOrgEd.Text, "S")
            fr.ShowDialog()
            strSif = fr.Sifra
            fr.Dispose()
            If strSif <> "" Then
                txtLokacID.Text = strSif.Trim
                System.Windows.Forms.SendKeys.Send(Chr(13))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the code cell, but the picker lists sections of the current unit and fills the
    ''' section cell.
    ''' </summary>
    Private Sub TxtSolsalixId_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSolsalixId.KeyDown
        Dim strSif As String
        If e.KeyCode = System.Windows.Forms.Keys.F12 Then
            Dim fr As New frmMatic("WHMSEKCIJA", txtOrgEd.Text, "S")
            fr.ShowDialog()
            strSif = fr.Sifra
            fr.Dispose()
            If strSif <> "" Then
                txtSolsalixId.Text = strSif.Trim
                System.Windows.Forms.SendKeys.Send(Chr(13))
            End If
        End If
    End Sub
End Class
