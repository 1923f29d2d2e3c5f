' Loads an order's lines into a grid, then counts packages as they pass by reading two signals.
' The first signal is counter pulses polled from the ComBrojac serial port by timCitajBrojac. The
' second is barcodes that reach the form's KeyPress as characters framed by Chr(2) and Chr(13).
' Each pulse arms timProveri for 3.5 seconds, and the belt stops if no barcode is handled before
' it ticks. Each barcode adds one package to the matching row through NajdiArtISmesti. When every
' row's invoiced quantity equals its ordered quantity, PotvrdiDoc builds and saves a document from
' the grid and the order's prices. The flags bProcitanBarKod and bProcitanBrojac, together with
' Poraka, carry state between the timers, the key handler and PrasanjeZaProdolzuvabje.
Imports System.Data.SqlClient

Public Class ObrVnesFaktOdLenta

    ''' <summary>
    ''' Set to True when a grid editor field is entered and to False when a header text box is
    ''' entered; MozePreviewNavig returns its negation.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox()
    Private WithEvents cmdPrik As New Button
    Private lblSifOe, lblImeOe As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv, True)
    Private lblSifOeDok, lblImeOeDok As New Label
    ''' <summary>
    ''' The trimmed text of this field is the org unit that PotvrdiDoc saves the document under,
    ''' while txtSifOe is the unit the order is looked up in.
    ''' </summary>
    Private WithEvents txtSifOeDok As New TugaSifra("OrgEd", 3, lblImeOeDok, GreskaProv, True)
    Private lblSifNar, lblImeNar As New Label
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
    Private lblBrNar As New Label
    Private WithEvents txtBrNar As New NumTextBox(True)
    Private RokKontrDali As String = "N"
    Private OrgEdRabati3 As String = "N"
    ''' <summary>
    ''' Used only to get the message text shown when the loaded order is already realized.
    ''' </summary>
    Private ResNorrelor As ResN = ResNasi.ResPorDaj

    Private tblFaktura As DataTable

    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Editor controls bound to the grid columns in NacrtajEkran; PrasanjeZaProdolzuvabje blanks
    ''' them after a document is saved.
    ''' </summary>
    Private WithEvents txtSifraArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtNarPaketi As New NumTextBox
    Private WithEvents txtNarKolic As New NumTextBox
    Private WithEvents txtFaktPaketi As New NumTextBox
    Private WithEvents txtFaktKolic As New NumTextBox
    Private WithEvents txtStatus As New OpstTextBox
    Private WithEvents txtImaKomerc As New OpstTextBox
    ''' <summary>
    ''' True between a Chr(2) and the next Chr(13); while it is set, typed characters go into
    ''' sBarKod instead of the focused control.
    ''' </summary>
    Private bPocniBarkod As Boolean = False
    Private sBarKod As String = ""
    ''' <summary>
    ''' Set when a barcode frame has been handled and cleared by each counter pulse in BrojacPlus;
    ''' timProveri checks it to decide whether a scan followed the pulse.
    ''' </summary>
    Private bProcitanBarKod As Boolean = False
    Private bProcitanBrojac As Boolean = False
    Private bPaketVoRed As Boolean = True
    ''' <summary>
    ''' Opened and closed together with ComBrojac by StartLenta and StopLenta; this code never reads
    ''' it, it only raises DTR after opening.
    ''' </summary>
    Private WithEvents ComLenta As New Rs232
    Private WithEvents ComBrojac As New Rs232
    Private WithEvents timCitajBrojac As New Timer
    ''' <summary>
    ''' Armed by each counter pulse with a 3500 ms interval and disabled on its first tick, so it
    ''' acts as a one-shot timeout.
    ''' </summary>
    Private WithEvents timProveri As New Timer
    ''' <summary>
    ''' Carries the outcome text from NajdiArtISmesti or the timeout to PrasanjeZaProdolzuvabje; the
    ''' exact value "KRAJ" makes it save the document instead of showing a message.
    ''' </summary>
    Private Poraka As String = ""
    Private WithEvents lstStavki As NasLstEd

    ''' <summary>
    ''' One stock row from sp_ZalKontrSer: NajdiKontrSer fills Kolicina from Zaliha and Lot from
    ''' KontrSer.
    ''' </summary>
    Private Structure ZaMagStavr
        Dim Sifra_Art As String
        Dim SpecOsn As String
        Dim Kolicina As Decimal
        Dim Lot As String
        Dim Paketi As Decimal
        Dim ImaKomerc As Integer
    End Structure

    ''' <summary>
    ''' Filled by NapolniGridOdNarac and read again by PotvrdiDoc, so the saved document takes its
    ''' header and prices from the last order loaded.
    ''' </summary>
    Private MojNar As New BazaNaracki
    ''' <summary>
    ''' Per-group accumulator in PrimeniKolicRabatAkoTreba: Kolic sums line quantities divided by
    ''' the article's units per group, and UcesKol receives the discount (times 100) when the group
    ''' total qualifies.
    ''' </summary>
    Public Structure PodelArtUsl
        Dim PodelArt As String
        Dim Kolic As Decimal
        Dim UcesKol As Decimal
        Dim UcesOsn As Decimal
    End Structure
    '----------------------------------------------------------------------
    Public Sub New(ByVal AktMoznost As String)
        ' The form opens maximized, without a border or minimize and maximize boxes.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = FormBorderStyle.None
        Me.WindowState = FormWindowState.Maximized
    End Sub
    '----------------------------------------------------------------------
    Protected Overrides Function ImeObrabotka() As String
        Return "RABOTA NA LENTA"
    End Function
    '----------------------------------------------------------------------
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    '----------------------------------------------------------------------
    Protected Overrides Sub NacrtajEkran()
        ' Builds the header group with four fields, then an eight-column grid beneath it bound to
        ' the editor controls.
        Dim fontLst As Font = New Font(TekProm.fontTekNum, 16)
        Dim fontHeadLst As Font = New Font(TekProm.fontTek, 16)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovGroup(Me.grboxOsn)

        DodPoleOpis("p-OE", 3, lblSifOe, txtSifOe, lblImeOe, 10)
        DodPoleDesnoOpis("m-oefriodobr", 3, lblSifOeDok, txtSifOeDok, lblImeOeDok, 10)
        DodPoleOpis("m-SifNar", 4, lblSifNar, txtSifNar, lblImeNar, 20)
        DodPole("p-br_naracka", 8, lblBrNar, DirectCast(txtBrNar, Control))
        ' The document unit label, field and name are shifted 100 pixels right, clear of the org
        ' unit name placed at the left of the same row.
        lblSifOeDok.Left = lblSifOeDok.Left + 100
        txtSifOeDok.Left = txtSifOeDok.Left + 100
        lblImeOeDok.Left = lblImeOeDok.Left + 100
        cmdPrik.Text = resTek.GetStrRob("p-prik")
        ZavrsiGroup(800)

        ' The grid's top is 80 pixels below the order number field; its last column "imakomerc"
        ' has width 0 and holds the units per package that NajdiArtISmesti multiplies the package
        ' count by.
        lstStavki = New NasLstEd("kr", 15, Me.txtBrNar.Top + 80, 770, 350, Nothing, False, fontLst, fontHeadLst)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("sifart", resTek.GetStrRob("p-art"), Me.txtSifraArt, 150, False, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), Me.txtImeArt, 350, True, Nothing)
            .DodajKolona("narpaketi", resTek.GetStrRob("p-paket"), Me.txtNarPaketi, 110, True, Nothing)
            .DodajKolona("narkolic", resTek.GetStrRob("p-kolicina"), Me.txtNarKolic, 110, True, Nothing)
            .DodajKolona("faktpaketi", resTek.GetStrRob("p-paket"), Me.txtFaktPaketi, 110, True, Nothing)
            .DodajKolona("faktkolic", resTek.GetStrRob("p-kolicina"), Me.txtFaktKolic, 110, True, Nothing)
            .DodajKolona("status", resTek.GetStrRob("status"), Me.txtStatus, 80, True, Nothing)
            .DodajKolona("imakomerc", "", Me.txtFaktKolic, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving to another row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {Me.lstStavki, Me.txtSifraArt, Me.txtImeArt, Me.txtNarPaketi, Me.txtNarKolic _
                                           , Me.txtFaktPaketi, Me.txtFaktKolic, Me.txtStatus, Me.txtImaKomerc})

        NovContainer(Me.pnlDesen)
        DefContainer()
        DodajHandleri()
    End Sub
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    '--------------------------------------------------------------------------------
    Protected Overrides Sub DrugoLoad()

        Me.Width = Me.grboxOsn.Width + 170

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            ' The message box is placed 20 pixels above cmdObrabotka, is widened by 200 and is set
            ' to a height of 150.
            .Location = New Point(Me.cmdObrabotka.Location.X, Me.cmdObrabotka.Location.Y - 20 - .Height)
            .Width += 200
            .Height = 150
        End With

        ' Users cannot delete grid rows, so the rows stay the ones loaded from the order until the
        ' grid is reloaded or cleared.
        lstStavki.MozeBrisenjeRed = False

        Me.cmdPrik.BringToFront()

        Me.txtSifOeDok.TabStop = False

        Me.ActiveControl = Me.txtSifOe

    End Sub
    '--------------------------------------------------------------------------------
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    '-------------------------------------------------------
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Navigation preview is allowed only while focus is in the header fields, not in the grid
        ' editors.
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function
    '-------------------------------------------------------
    Private Sub DodajHandleri()
        ' Header text boxes mark the grid as inactive on Enter, and the article code and name
        ' editors mark it as active.
        DodajHandleriBlok(grboxOsn)
        AddHandler txtSifraArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
    End Sub
    '-------------------------------------------------------
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        ' Only direct children of the given container that are OpstTextBox get the handler; nested
        ' controls are not searched.
        Dim cc As Control
        For Each cc In MojBlok.Controls
            If TypeOf (cc) Is OpstTextBox Then
                AddHandler cc.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub
    '-------------------------------------------------------
    Protected Overrides Sub IzvrsiObrabotka()
        Me.ActiveControl = txtSifOe

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = Me.cmdKraj
    End Sub

    '------------------------------------------------------------------------------------
    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click

    End Sub


    ''' <summary>
    ''' Leaving any of the four header fields with a valid value tries to load the order; loading
    ''' only proceeds once all four are filled.
    ''' </summary>
    Private Sub txtBrNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Validated, txtBrNar.Validated, txtSifOe.Validated, txtSifOeDok.Validated

        NapolniGridOdNarac()
    End Sub
    ''' <summary>
    ''' Checks the header fields in screen order and puts focus on the first empty one; an order
    ''' number of "0" counts as empty.
    ''' </summary>
    Private Sub NapolniGridOdNarac()
        If txtSifOe.Text.Trim = "" Then
            txtSifOe.Focus()
            Exit Sub
        End If

        If txtSifOeDok.Text.Trim = "" Then
            txtSifOeDok.Focus()
            Exit Sub
        End If

        If txtSifNar.Text.Trim = "" Then
            txtSifNar.Focus()
            Exit Sub
        End If

        If txtBrNar.Text.Trim = "" OrElse txtBrNar.Text.Trim = "0" Then
            txtBrNar.Focus()
            Exit Sub
        End If
        Dim mojArt As New BazaArtikl()
        ' The order is looked up by org unit, order type and number, and must already exist.
        If MojNar.Podigni(txtSifOe.Text.Trim, txtSifNar.Text.Trim, txtBrNar.Text.Trim, PodigniOpcii.Postoecki) Then

            MojNar.PostaviBrNarAkoMoras(txtBrNar.Text)
            ' A fully realized order is only reported in the message box; the grid and the serial
            ' ports are left as they were.
            If UnvMater.NarCelaRealDali(MojNar.Realiziran, MojNar.NacinZatv) Then
                TekstPoraki.AppendText(ResNorrelor.GetStrRob("profaktnarreal") + UnvFormat.OeDokBroj(txtSifOe.Text.Trim, txtSifNar.Text.Trim, txtBrNar.Text.Trim) + vbNewLine)
                Exit Sub
            End If
            Dim mojStavka As StaNaracki
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            For Each mojStavka In MojNar.Stavki

                ' Order lines whose article cannot be loaded are skipped, so the grid can have
                ' fewer rows than the order.
                If mojArt.Podigni(mojStavka.STSifra_Art.Trim, PodigniOpcii.Postoecki) Then
                    Dim kolPaketi As Decimal = 0
                    ' Ordered packages = ordered quantity / units per package, e.g. 48 units with
                    ' Imakomerc 12 gives 4; a zero Imakomerc leaves 0 packages.
                    If mojArt.Imakomerc > 0 Then
                        kolPaketi = mojStavka.STKolic / mojArt.Imakomerc
                    End If
                    ' Columns in grid order: article, name, ordered packages, ordered quantity,
                    ' empty invoiced packages, quantity and status, then units per package.
                    Dim wRedica() As String = {mojStavka.STSifra_Art, mojStavka.STImeArt, Konv.ObjVoStr(kolPaketi) _
                                               , Konv.ObjVoStr(mojStavka.STKolic), "", "", "", Konv.ObjVoStr(mojArt.Imakomerc)}

                    lstStavki.DodajRedica(wRedica)
                End If
            Next
            lstStavki.ZavrsiCrtanje()
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
            lstStavki.TekRed = 2

            ' Counting starts only after a valid, unrealized order has filled the grid.
            StartLenta()
        Else
            ' For a missing order, the order type and number fields are cleared along with the org
            ' unit, and the grid is left with one empty row.
            MsgBox("Nepostoi Naravka: " + txtSifOe.Text.Trim + "-" + txtSifNar.Text.Trim + "/" + txtBrNar.Text.Trim)
            txtSifOe.Text = ""
            txtSifNar.Text = ""
            txtBrNar.Text = ""
            lstStavki.BrisiListaImaPrazenRed()
        End If
        txtSifOe.Focus()
    End Sub

    ''' <summary>
    ''' Collects barcode frames: Chr(2) starts a frame, later characters are appended to sBarKod,
    ''' and Chr(13) ends it. All three kinds of character are consumed so they never reach the
    ''' focused control. If a barcode was already handled since the last counter pulse
    ''' (bProcitanBarKod True), frames are still consumed but neither stored nor processed.
    ''' </summary>
    Private Sub ObrVnesFaktOdLenta_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim DaliNastani As Boolean = True


        If bProcitanBarKod Then
            If e.KeyChar = Chr(2) Then
                bPocniBarkod = True
                e.Handled = True
            ElseIf e.KeyChar = Chr(13) AndAlso bPocniBarkod Then
                bProcitanBarKod = True
                bProcitanBrojac = False
                bPocniBarkod = False
                e.Handled = True
            Else
                If bPocniBarkod = DaliNastani Then
                    e.Handled = True
                End If
            End If

        Else

            If e.KeyChar = Chr(2) Then
                sBarKod = ""
                bPocniBarkod = True
                e.Handled = True
            ElseIf e.KeyChar = Chr(13) AndAlso bPocniBarkod Then
                ' NajdiArtISmesti runs first, so a scanned package is always counted in the grid.
                ' The belt then stops when the scan failed, or when no counter pulse came before
                ' it; OrElse skips the pulse check when the scan already failed.
                If Not NajdiArtISmesti(sBarKod, Poraka) OrElse Not bProcitanBrojac Then
                    Application.DoEvents()
                    StopLenta()
                    PrasanjeZaProdolzuvabje()
                End If

                ' Marks the pulse as matched so the pending timProveri tick does not report a
                ' missing barcode.
                bProcitanBarKod = True
                Application.DoEvents()
                bProcitanBrojac = False
                bPocniBarkod = False
                Application.DoEvents()
                e.Handled = True
            Else
                If bPocniBarkod = DaliNastani Then
                    sBarKod = sBarKod & e.KeyChar
                    e.Handled = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps the barcode to an article code and scans every row. Each row with that code gets one
    ''' more package, and its invoiced quantity becomes packages × units per package. Status becomes
    ''' "C" when the invoiced quantity text equals the ordered quantity text, otherwise "D".
    ''' Example: ordered 24 with 12 per package gives 1/12 "D", then 2/24 "C". Returns False with a
    ''' message when no row matched, and "KRAJ" when every row is complete.
    ''' </summary>
    Private Function NajdiArtISmesti(ByVal wBarKod As String, ByRef Poraka As String) As Boolean
        Poraka = ""
        Dim wSifArt As String = ""
        Dim wRedBar As Integer = 0
        Dim bNajdenArt As Boolean = False
        Dim bImaNezavrsena As Boolean = False

        wSifArt = BarKod.NajdiSifraOdBar(wBarKod)
        For wRedBar = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("sifart", wRedBar).Trim = wSifArt.Trim Then
                ' A row that is already complete accepts no more packages: the timeout timer is
                ' stopped, the barcode is marked as read, and the scan returns at once without
                ' changing any row.
                If lstStavki.Pole("status", wRedBar).Trim = "C" Then
                    timProveri.Enabled = False
                    bProcitanBarKod = True
                    Poraka = "KOLICINATA OD TOJ ARTIKAL E CELOSNA"
                    Return False
                End If

                ' The package count is read as an integer, so fractional cell values are not kept.
                Dim PaketiNum As Integer = Konv.ObjVoInt(lstStavki.Pole("faktpaketi", wRedBar)) + 1
                lstStavki.Stavi("faktpaketi", wRedBar, Konv.ObjVoStr(PaketiNum))
                lstStavki.Stavi("faktkolic", wRedBar, Konv.ObjVoStr(PaketiNum * Konv.ObjVoInt(lstStavki.Pole("imakomerc", wRedBar))))

                'proveruvanje dali e celosna kolicinata
                If lstStavki.Pole("narkolic", wRedBar) = lstStavki.Pole("faktkolic", wRedBar) Then
                    ' The completeness check compares the two cells as text, so "24" and "24.00"
                    ' would not count as equal.
                    lstStavki.Stavi("status", wRedBar, "C")
                Else
                    lstStavki.Stavi("status", wRedBar, "D")
                End If
                ' TekRed is set one lower than the 1-based row index that Pole and Stavi use, then
                ' the grid is redrawn from its list.
                lstStavki.TekRed = wRedBar - 1
                lstStavki.OsveziOdLista()
                bNajdenArt = True
            End If
            ' Checked for every row, including rows visited before the match, so "KRAJ" is only
            ' returned when no row has unequal ordered and invoiced quantities.
            If lstStavki.Pole("narkolic", wRedBar) <> lstStavki.Pole("faktkolic", wRedBar) Then
                bImaNezavrsena = True
            End If
        Next
        If Not bNajdenArt Then
            Poraka = "GO NEMA TOJ ARTIKAL VO NARACKATA"
            Return False
        End If
        If Not bImaNezavrsena Then
            Poraka = "KRAJ"
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' For "KRAJ", both timers stop and the document is saved under the document org unit. A
    ''' successful save clears the header fields and editors and leaves the grid with one empty row;
    ''' a failed save keeps everything on screen. Any other Poraka stops the ports and shows it in a
    ''' message box. In every case the ports are then reopened and both flags are cleared, so
    ''' counting resumes after the message is closed.
    ''' </summary>
    Private Sub PrasanjeZaProdolzuvabje()
        If Poraka = "KRAJ" Then
            timCitajBrojac.Enabled = False
            timProveri.Enabled = False
            If PotvrdiDoc(txtSifOeDok.Text.Trim) Then
                txtSifOe.Text = ""
                txtSifNar.Text = ""
                txtBrNar.Text = ""
                txtSifOe.Focus()
                lstStavki.PocniCrtanje()
                lstStavki.BrisiLista()
                lstStavki.DodajRedica()
                lstStavki.ZavrsiCrtanjeBezFokus()
                txtSifraArt.Text = ""
                txtImeArt.Text = ""
                txtNarPaketi.Text = ""
                txtNarKolic.Text = ""
                txtFaktPaketi.Text = ""
                txtFaktKolic.Text = ""
                txtStatus.Text = ""
                txtImaKomerc.Text = ""
            End If
        Else
            StopLenta()
            Msg.Por("", Poraka)
        End If
        StartLenta()
        bProcitanBrojac = False
        bProcitanBarKod = False
    End Sub
    ''' <summary>
    ''' Each port is closed and then opened again. ComBrojac opens at 1200 baud and ComLenta at
    ''' 9600, both with 8 data bits, no parity and one stop bit. Counter polling is enabled between
    ''' the two opens.
    ''' </summary>
    Private Sub StartLenta()
        bProcitanBrojac = False
        bProcitanBarKod = False
        ComBrojac.Close()
        ComBrojac.Open(1, 1200, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 100)
        timCitajBrojac.Enabled = True
        ComLenta.Close()
        ComLenta.Open(2, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 100)
        ComLenta.Dtr = True

    End Sub
    ''' <summary>
    ''' Stops counter polling and closes both ports; timProveri is left as it is, so callers that
    ''' need it stopped disable it themselves.
    ''' </summary>
    Private Sub StopLenta()
        bProcitanBrojac = False
        bProcitanBarKod = False
        timCitajBrojac.Enabled = False
        ComBrojac.Close()
        ComLenta.Close()
    End Sub

    ''' <summary>
    ''' Disables itself while draining the port, because Application.DoEvents inside the loop could
    ''' otherwise let another tick start over it. It reads one byte at a time until Read returns -1,
    ''' and counts one pulse for each character with code 1040 that is followed later by one with
    ''' code 160. Any exception ends the loop silently, and the timer is always re-enabled
    ''' afterwards.
    ''' </summary>
    Private Sub timCitajBrojac_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timCitajBrojac.Tick
        Dim DaliPocnuva As Boolean = False
        Dim bytProcitan As Char
        timCitajBrojac.Enabled = False
        Try
            ' DaliPocnuva is local to this tick, so a 1040 received at the end of one tick and a
            ' 160 at the start of the next are not counted as a pulse.
            While ComBrojac.Read(1) <> -1
                bytProcitan = Chr(ComBrojac.InputStream(0))
                If Convert.ToInt32(bytProcitan) = 1040 Then
                    DaliPocnuva = True
                ElseIf Convert.ToInt32(bytProcitan) = 160 Then
                    If DaliPocnuva Then
                        DaliPocnuva = False
                        BrojacPlus()
                    End If
                End If
                Application.DoEvents()
            End While
        Catch ex As Exception
        End Try
        timCitajBrojac.Enabled = True
    End Sub
    ''' <summary>
    ''' Each pulse clears the barcode flag and restarts the 3500 ms window in which a barcode must
    ''' arrive.
    ''' </summary>
    Private Sub BrojacPlus()
        bProcitanBarKod = False
        bProcitanBrojac = True
        timProveri.Interval = 3500
        timProveri.Enabled = True
    End Sub
    ''' <summary>
    ''' Stops the timeout timer and closes both ports when the form closes.
    ''' </summary>
    Private Sub ObrVnesFaktOdLenta_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timProveri.Enabled = False
        StopLenta()
    End Sub

    ''' <summary>
    ''' One-shot check: when no barcode was handled since the last pulse, the belt stops with a
    ''' message; PrasanjeZaProdolzuvabje then reopens the ports once the message is closed.
    ''' </summary>
    Private Sub timProveri_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timProveri.Tick
        timProveri.Enabled = False
        If Not bProcitanBarKod Then
            Poraka = "NE E PROCITAN BARKODOT"
            StopLenta()
            PrasanjeZaProdolzuvabje()
        End If
        Dim mojDok As New BazaDokr

    End Sub
    '---------------------------------------------
    Private Function PotvrdiDoc(ByVal Vo_Sifra_OE As String) As Boolean

        Dim i As Integer
        Dim BrojacStavr As Integer = lstStavki.BrojNaRedici
        Dim k As Integer
        Dim j As Integer
        Dim mojKomint As New BazaKomint
        Dim mojOrgEd As New BazaOrgEd

        Dim DatSoVreme As Date = TekParam.ZemiDenesenDatumOdServer

        Dim wError As Greski
        Dim wBrNar As String
        Dim wSifArt As String
        Dim wImeArt As String
        Dim wKolic As Decimal
        Dim wPaketi As Decimal
        Dim wImaKomerc As Decimal
        Dim wSpecFormaPecSpecRabatKomint As String
        Dim wSpecFormaOENeTreba As String
        Dim Spec_Forma_Pec_TipD As String
        Dim Spec_Forma_Pec_Proc As Decimal
        Dim Spec_Forma_Pec_Koic As String
        ' Parameters controlling the special-form marker and how the quantity discount is grouped;
        ' the type and org unit lists are comma-separated strings.
        Dim RabatPoPodelArt As String = TekParam.ZemiStr("RabatPoPodelArt")
        wSpecFormaPecSpecRabatKomint = TekParam.ZemiStr("SpecFormaPecSpecRabatKomint")
        wSpecFormaOENeTreba = TekParam.ZemiStr("SpecFormaOENeTreba")
        Spec_Forma_Pec_TipD = TekParam.ZemiStr("Spec_Forma_Pec_TipD")
        Spec_Forma_Pec_Proc = TekParam.ZemiDec("Spec_Forma_Pec_Proc")
        Spec_Forma_Pec_Koic = TekParam.ZemiStr("Spec_Forma_Pec_Koic")

        Dim wSpecFormaPec As String = ""
        Dim bDojdeNarNaOE As Boolean = True
        Dim wStavkiDok() As Stavr
        Dim TipDok As String = ""
        '---------------
        Dim NacinZatvNar As String = ""
        '---------------------------
        ReDim wStavkiDok(BrojacStavr)

        ' The document org unit supplies the tax flag for stock prices, the planned-price switch
        ' and the discount settings used below.
        If Not mojOrgEd.Podigni(Vo_Sifra_OE, PodigniOpcii.Postoecki, wError) Then
            Return False
        End If
        wBrNar = MojNar.Broj_Nar

        Dim mojTipNar As New BazaTipNar
        If mojTipNar.Podigni(MojNar.Sifra_Nar, PodigniOpcii.Postoecki, wError) Then
            TipDok = mojTipNar.OdiVo_Sifra_Dok
            NacinZatvNar = mojTipNar.NacinZatv
        End If

        MojNar.PostaviBrNarAkoMoras(wBrNar)

        ' The marker is "P" followed by a percent. A customer Spec_Rabat above 0, when enabled,
        ' gives e.g. Spec_Rabat 5 → "P5", unless the org unit is listed in SpecFormaOENeTreba or
        ' the document type is missing from Spec_Forma_Pec_TipD. Otherwise a customer whose
        ' KojaCenaKom is found as a substring of Spec_Forma_Pec_Koic, and who has Aneks1, gets
        ' Spec_Forma_Pec_Proc.
        If mojKomint.Podigni(MojNar.Sifra_Kup, PodigniOpcii.Postoecki, wError) Then
            If Spec_Forma_Pec_Proc > 0 OrElse wSpecFormaPecSpecRabatKomint = "D" Then
                If wSpecFormaPecSpecRabatKomint = "D" AndAlso mojKomint.Spec_Rabat > 0 Then

                    If wSpecFormaOENeTreba <> "" Then
                        ' List entries are split on commas without trimming, so they must match
                        ' the org unit code exactly.
                        Dim SoO() As String = wSpecFormaOENeTreba.Split(CType(",", Char))
                        If Array.IndexOf(SoO, Vo_Sifra_OE) >= 0 Then
                            bDojdeNarNaOE = False
                        End If
                    End If
                    If Spec_Forma_Pec_TipD.Trim <> "" Then
                        Dim SoT() As String = Spec_Forma_Pec_TipD.Split(CType(",", Char))
                        If Array.IndexOf(SoT, TipDok) < 0 Then
                            bDojdeNarNaOE = False
                        End If
                    End If

                    If bDojdeNarNaOE Then
                        wSpecFormaPec = "P" & mojKomint.Spec_Rabat.ToString
                    End If
                ElseIf mojKomint.KojaCenaKom <> "" AndAlso mojKomint.Aneks1.Trim <> "" AndAlso Spec_Forma_Pec_Koic.IndexOf(mojKomint.KojaCenaKom) >= 0 Then
                    wSpecFormaPec = "P" & Spec_Forma_Pec_Proc.ToString
                End If
            End If
        Else
            Return False
        End If

        ' k counts the lines actually built; rows with an empty article code are skipped and do
        ' not get a line number.
        k = -1
        For i = 0 To BrojacStavr - 1
            wSifArt = lstStavki.Pole("sifart", i + 1).Trim
            If wSifArt <> "" Then
                wImeArt = lstStavki.Pole("imeart", i + 1).Trim
                wPaketi = Konv.TxtVoDec(lstStavki.Pole("faktpaketi", i + 1))
                wKolic = Konv.TxtVoDec(lstStavki.Pole("faktkolic", i + 1))
                wImaKomerc = Konv.TxtVoDec(lstStavki.Pole("imakomerc", i + 1))
                k = k + 1
                With wStavkiDok(k)
                    ' Line numbers are 1-based and follow the order of the non-empty grid rows.
                    .STRBr = k + 1
                    .STSifra_Art = wSifArt
                    .STKolic = wKolic
                    .STNabCena = 0
                    .STVlIzl = "I"
                    .STDobav = ""
                    .STDanDokCena = "D"
                    .STDanMagCena = mojOrgEd.CeniSoDanok
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STKontrSer = ""
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                    ' Prices and discounts are copied from every order line with the same article,
                    ' so when an article occurs more than once the last one wins.
                    For j = 0 To UBound(MojNar.Stavki)
                        If MojNar.Stavki(j).STSifra_Art.Trim = wSifArt Then
                            ' The document price always includes tax ("D"). When the order header
                            ' uses the same flag, the price is copied as is. Otherwise the order
                            ' line's own flag decides the conversion: a tax-inclusive price is
                            ' divided by 1 + rate/100, and any other price is multiplied by it.
                            ' Example: 118 at STPOsn 18 gives 100. Results are rounded to 4
                            ' decimals.
                            If MojNar.DanDokCena = wStavkiDok(k).STDanDokCena Then
                                wStavkiDok(k).STDokCena = MojNar.Stavki(j).STDokCena
                            ElseIf MojNar.Stavki(j).STDanDokCena = "D" Then
                                'pretvranje vo ddv
                                wStavkiDok(k).STDokCena = Math.Round(MojNar.Stavki(j).STDokCena / (1 + MojNar.Stavki(j).STPOsn / 100), 4)
                            Else
                                wStavkiDok(k).STDokCena = Math.Round(MojNar.Stavki(j).STDokCena * (1 + MojNar.Stavki(j).STPOsn / 100), 4)
                            End If

                            '-------------------------------
                            'MagCena 16.03.2007
                            If MojNar.DanDokCena = wStavkiDok(k).STDanMagCena Then
                                wStavkiDok(k).STMagCena = MojNar.Stavki(j).STDokCena
                            ElseIf MojNar.Stavki(j).STDanDokCena = "D" Then
                                'pretvranje vo ddv
                                wStavkiDok(k).STMagCena = Math.Round(MojNar.Stavki(j).STDokCena / (1 + MojNar.Stavki(j).STPOsn / 100), 4)
                            Else
                                wStavkiDok(k).STMagCena = Math.Round(MojNar.Stavki(j).STDokCena * (1 + MojNar.Stavki(j).STPOsn / 100), 4)
                            End If
                            '---------------------------------
                            wStavkiDok(k).STPTar = MojNar.Stavki(j).STPTar
                            wStavkiDok(k).STPOsn = MojNar.Stavki(j).STPOsn
                            wStavkiDok(k).STPOsnPren = MojNar.Stavki(j).STPOsn
                            wStavkiDok(k).STUces = MojNar.Stavki(j).STUces
                            wStavkiDok(k).STUcesDod = MojNar.Stavki(j).STUcesDod
                            wStavkiDok(k).STUcesOsn = MojNar.Stavki(j).STUcesOsn
                            wStavkiDok(k).STUcesKol = MojNar.Stavki(j).STUcesKol

                            ' When enabled, the planned price replaces the stock price and is
                            ' converted when its tax flag differs. Example: 59 flagged "D" with
                            ' rate 18 gives 50 for a unit without tax in stock prices. This value
                            ' is not rounded.
                            If mojOrgEd.VleciPlanskaC = "D" Then
                                Dim PlanskaC As Decimal = 0
                                Dim PlanskaCDanMagCena As String = ""
                                UnvMater.NajdiPlanskaCena(Vo_Sifra_OE, wSifArt, DatSoVreme, PlanskaC, PlanskaCDanMagCena)
                                If PlanskaCDanMagCena <> wStavkiDok(k).STDanMagCena Then
                                    If PlanskaCDanMagCena = "D" Then
                                        PlanskaC = PlanskaC / (1 + wStavkiDok(k).STPOsn / 100)
                                    ElseIf PlanskaCDanMagCena = "N" Then
                                        PlanskaC = PlanskaC * (1 + wStavkiDok(k).STPOsn / 100)
                                    End If

                                End If
                                wStavkiDok(k).STMagCena = PlanskaC
                            End If
                        End If
                    Next
                End With
            End If
        Next
        ' Shrinks the array to the k+1 lines built; with no filled rows, k is -1 and the array
        ' becomes empty.
        ReDim Preserve wStavkiDok(k)
        ' The quantity discount is applied only when the org unit has Rabati3 = "3" and
        ' KolicUslRabat = "D".
        If mojOrgEd.Rabati3 = "3" AndAlso mojOrgEd.KolicUslRabat = "D" Then
            PrimeniKolicRabatAkoTreba(wStavkiDok, MojNar.Sifra_Kup, RabatPoPodelArt, mojKomint.Uces_Kol, mojKomint.Sifra_Tip)
        End If

        ' No document is saved when there are no lines, yet the function still returns True.
        If k > -1 Then
            If Not ZacuvajMaterijalno(Vo_Sifra_OE, wStavkiDok, MojNar, DatSoVreme, wSpecFormaPec, TipDok, NacinZatvNar) Then
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Lot splitting runs first, because it can add lines. The header is then copied from the
    ''' order, the next document number is taken and the totals are computed. After a successful
    ''' save, the post-processing for a new document runs and the document key is written to the
    ''' message box.
    ''' </summary>
    Private Function ZacuvajMaterijalno(ByVal SifOE As String, ByVal wStavkiDok() As Stavr _
                                    , ByVal MojNar As BazaNaracki _
                                    , ByVal DatSoVreme As Date, ByVal wSpecFormaPec As String, ByVal wTipDok As String, ByVal wNacinZatvNar As String) As Boolean

        Dim wError As Greski
        Dim wPrevz As String = ""
        Dim wZabeleska As String
        If Not NapraviStavkiZaStavr(wStavkiDok, MojNar, SifOE) Then
            MessageBox.Show("Ne moze da se napravat stavki")
            Return False
        End If
        wZabeleska = ""

        Dim MojDok As New BazaDokr
        With MojDok
            .Sifra_oe = SifOE
            .Sifra_dok = wTipDok
            ' The number is fetched before the save, so it is the next free number at that moment.
            .Broj_dok = .SledenBroj()
            wPrevz = PrvoKonto(.DozvKta)
            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            .RealOe = MojNar.Sifra_oe
            .RealDok = MojNar.Sifra_Nar
            .RealBroj = MojNar.Broj_Nar
            .RealOper = MojNar.SifraOper
            .RealNacinZatv = wNacinZatvNar
            .ParcZatvNar = "D"
            '----------------------za identif br na promet 2005-04-05
            .Identif_Br = MojNar.Identif_Br
            .Ispratnica = ""
            .Opis = MojNar.Opis
            .Sifra_Kup = MojNar.Sifra_Kup
            .Sifra_Obj = MojNar.Sifra_Obj
            .Datum_dok = DatSoVreme.Date
            .Rok = MojNar.Rok
            .Uces = MojNar.Uces
            .Kasa = MojNar.Kasa
            .KasaPoDDV = 0
            ' Matches the "D" tax flag set on every document price; the stock-price flag is taken
            ' from the first line, since all lines got it from the same org unit.
            .DanDokCena = "D"
            .DanMagCena = wStavkiDok(0).STDanMagCena
            .Sifra_Pat = MojNar.Sifra_Pat
            .SpecFormaPec = wSpecFormaPec
            .Sifra_Nivo = MojNar.Sifra_Nivo
            .Stavki = wStavkiDok
            ' Totals are computed from the final line array, after lot splitting, and before the
            ' save.
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            If .Zacuvaj(wError) Then
                .NaknadniObr(SostDataObj.DefiniranNov)
                TekstPoraki.AppendText("Vnesen e dok." + UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok) + vbNewLine)
                Return True
            Else
                TekstPoraki.AppendText("Ne e vnesen dok. Greska; " + wError.Poraka + vbNewLine)
                Return False
            End If
        End With
    End Function
    ''' <summary>
    ''' Runs only when the RokKontr parameter is "R", "K" or "2". Each line without a lot, whose
    ''' article has RokKontrDali "D", is spread over the lots returned by NajdiKontrSer. The first
    ''' lot is written onto the line itself, capping its quantity. Further lots become extra lines,
    ''' and any remainder becomes a line with no lot. Example: 10 units with lots A=4 and B=3 gives
    ''' A 4, B 3 and 3 without a lot. All extra lines are appended after the existing lines.
    ''' </summary>
    Private Function NapraviStavkiZaStavr(ByRef TekStavr() As Stavr, ByVal MojNar As BazaNaracki _
                                           , ByVal wSifOE As String) As Boolean

        Dim i As Integer
        Dim wUb As Integer = UBound(TekStavr)

        If (TekParam.RokKontr <> "R") AndAlso (TekParam.RokKontr <> "K") AndAlso (TekParam.RokKontr <> "2") Then
            Return True
        End If
        Dim Greska As Greski
        Dim PodelbaPaketiZalEx() As ZaMagStavr

        Try
            Dim MojArt As New BazaArtikl
            Dim BrojacStavr As Integer = -1
            ' Declared with upper bound -1, so it starts empty and grows by one with each extra
            ' line.
            Dim StavrDodolzinu(BrojacStavr) As Stavr
            Dim j As Integer
            For i = 0 To wUb
                If TekStavr(i).STKontrSer.Trim = "" Then
                    If MojArt.Podigni(TekStavr(i).STSifra_Art, PodigniOpcii.Postoecki, Greska) Then
                        If MojArt.RokKontrDali = "D" Then
                            If NajdiKontrSer(wSifOE, TekStavr(i).STSifra_Art, PodelbaPaketiZalEx) Then
                                Dim IznosKol As Decimal = 0
                                Dim PrimenKol As Decimal = TekStavr(i).STKolic

                                For j = 0 To UBound(PodelbaPaketiZalEx)
                                    If j = 0 Then
                                        TekStavr(i).STKontrSer = PodelbaPaketiZalEx(j).Lot
                                        ' When the first lot covers the whole quantity, the line
                                        ' keeps its quantity and only gets the lot, and the loop
                                        ' ends at the check below.
                                        If PodelbaPaketiZalEx(j).Kolicina >= PrimenKol Then
                                            IznosKol = TekStavr(i).STKolic
                                        Else
                                            IznosKol = PodelbaPaketiZalEx(j).Kolicina
                                            TekStavr(i).STKolic = PodelbaPaketiZalEx(j).Kolicina
                                        End If
                                    Else
                                        BrojacStavr = BrojacStavr + 1
                                        ReDim Preserve StavrDodolzinu(BrojacStavr)
                                        StavrDodolzinu(BrojacStavr) = TekStavr(i)
                                        StavrDodolzinu(BrojacStavr).STKolic = 0
                                        ' Each later lot takes either what is still missing or its
                                        ' whole stock, whichever is smaller.
                                        If PodelbaPaketiZalEx(j).Kolicina >= (PrimenKol - IznosKol) Then
                                            StavrDodolzinu(BrojacStavr).STKolic = (PrimenKol - IznosKol)
                                            IznosKol = PrimenKol
                                        Else
                                            StavrDodolzinu(BrojacStavr).STKolic = PodelbaPaketiZalEx(j).Kolicina
                                            IznosKol = IznosKol + PodelbaPaketiZalEx(j).Kolicina
                                        End If
                                        StavrDodolzinu(BrojacStavr).STKontrSer = PodelbaPaketiZalEx(j).Lot

                                    End If

                                    If IznosKol >= PrimenKol Then Exit For
                                Next
                                ' The remainder line is added only when at least one lot was
                                ' returned; with no lots, the original line stays unchanged and
                                ' without a lot.
                                If PrimenKol > IznosKol AndAlso UBound(PodelbaPaketiZalEx) >= 0 Then
                                    BrojacStavr = BrojacStavr + 1
                                    ReDim Preserve StavrDodolzinu(BrojacStavr)
                                    StavrDodolzinu(BrojacStavr) = TekStavr(i)
                                    StavrDodolzinu(BrojacStavr).STKolic = (PrimenKol - IznosKol)
                                    StavrDodolzinu(BrojacStavr).STKontrSer = ""
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            If BrojacStavr > -1 Then
                ReDim Preserve TekStavr(wUb + BrojacStavr + 1)
                For j = 0 To BrojacStavr
                    TekStavr(wUb + j + 1) = StavrDodolzinu(j)
                Next
            End If
        Catch ex As Exception

            MessageBox.Show("Greska vo priprema na stavki na dok.")
            Return False
        End Try
        Return True
    End Function


    Private Shared Function NajdiKontrSer(ByVal wSifOE As String, ByVal wSifArt As String, ByRef wRez() As ZaMagStavr) As Boolean
        Dim myReader As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand
        Dim i As Integer = -1

        ReDim wRez(i)
        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZalKontrSer"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", wSifOE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaZal", "P"))
                myReader = .ExecuteReader
            End With

            With myReader
                Do While .Read
                    i = i + 1
                    ReDim Preserve wRez(i)
                    wRez(i).Kolicina = Konv.ObjVoDec(myReader("Zaliha"))
                    wRez(i).Lot = Konv.ObjVoStr(myReader("KontrSer"))
                Loop
                .Close()
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function
    '------------------------------------------------------------------------------------------------
    Private Shared Sub PrimeniKolicRabatAkoTreba(ByRef TekStavr() As Stavr, ByVal wSifKup As String, ByVal RabatPoPodelArt As String _
                                             , ByVal wKolicRabat As Decimal, ByVal wSifTip As String)
        Dim i As Integer
        Dim l As Integer
        Dim k As Integer
        Dim PodelArt As String
        Dim KolicKrajna As Decimal
        Dim KolicZbir As Decimal
        Dim KolicVoPodelArt As Decimal
        ' Holds each line's group name so that, after the groups are tested, every line can find
        ' its group's result.
        Dim tmpPodelArt(UBound(TekStavr)) As String
        Dim UcesPodDef As Boolean
        Dim Podelba() As PodelArtUsl
        If RabatPoPodelArt = "D" Then
            If wSifTip = "1" Then
                For i = 0 To UBound(TekStavr)
                    TekStavr(i).STUcesKol = wKolicRabat * 100
                Next
            Else


                ReDim Podelba(UBound(TekStavr))
                k = -1
                ' A line's contribution to its group is quantity / ImaKomerc from Katart, e.g. 36
                ' / 12 = 3. Lines with zero quantity, no group, or zero units add nothing.
                For i = 0 To UBound(TekStavr)
                    KolicKrajna = 0
                    KolicZbir = TekStavr(i).STKolic
                    KolicVoPodelArt = 0
                    PodelArt = ""
                    If KolicZbir <> 0 Then
                        If NajdiPodOdArt(cn, TekStavr(i).STSifra_Art, PodelArt, KolicVoPodelArt) Then
                            tmpPodelArt(i) = PodelArt
                            If KolicVoPodelArt <> 0 Then
                                KolicKrajna = KolicZbir / KolicVoPodelArt
                            End If
                        End If
                    End If
                    If KolicKrajna > 0 AndAlso PodelArt <> "" Then
                        UcesPodDef = False
                        ' Groups are kept in first-seen order; l ends on the existing entry, or on
                        ' the new one, before the contribution is added.
                        For l = 0 To k
                            If Podelba(l).PodelArt = PodelArt Then
                                UcesPodDef = True
                                Exit For
                            End If
                        Next
                        If Not UcesPodDef Then
                            k = k + 1
                            Podelba(k).PodelArt = PodelArt
                            Podelba(k).Kolic = 0
                            l = k
                        End If
                        Podelba(l).Kolic += KolicKrajna
                    End If
                Next

                ' With no qualifying group, k stays -1 and the array is resized to empty, so the
                ' loops below do nothing.
                ReDim Preserve Podelba(k)

                For l = 0 To k
                    ' A group gets wKolicRabat × 100 only when UnvRabat.ZemiKolicRabatSoPodelArt
                    ' returns True for its total; other groups keep UcesKol 0.
                    If UnvRabat.ZemiKolicRabatSoPodelArt(Podelba(l).Kolic, wKolicRabat, Podelba(l).PodelArt, wSifTip) Then
                        Podelba(l).UcesKol = wKolicRabat * 100
                    End If
                Next

                ' Lines whose group matched no entry keep STUcesKol 0 and their STUces unchanged.
                For i = 0 To UBound(TekStavr)
                    TekStavr(i).STUcesKol = 0
                    For l = 0 To k
                        If tmpPodelArt(i) = Podelba(l).PodelArt Then
                            TekStavr(i).STUcesKol = Podelba(l).UcesKol
                            TekStavr(i).STUces = (1 - (1 - TekStavr(i).STUcesOsn / 10000) * (1 - TekStavr(i).STUcesKol / 10000) * (1 - TekStavr(i).STUcesDod / 10000)) * 100
                            Exit For
                        End If
                    Next
                Next
            End If
        Else
            KolicZbir = 0
            If wSifTip = "1" OrElse wSifTip = "99" Then
                For i = 0 To UBound(TekStavr)
                    TekStavr(i).STUcesKol = wKolicRabat * 100
                Next
            Else

                ' Without grouping, one total of quantity / units per group over all positive
                ' lines decides a single rate for every line.
                For i = 0 To UBound(TekStavr)
                    KolicKrajna = TekStavr(i).STKolic
                    If KolicKrajna > 0 Then
                        NajdiPodOdArt(cn, TekStavr(i).STSifra_Art, PodelArt, KolicVoPodelArt)
                        If KolicVoPodelArt <> 0 Then
                            KolicZbir = KolicZbir + (KolicKrajna / KolicVoPodelArt)
                        End If
                    End If
                Next
                UnvRabat.ZemiKolicRabat(KolicZbir, wKolicRabat, "")
                For i = 0 To UBound(TekStavr)
                    TekStavr(i).STUcesKol = wKolicRabat * 100
                    TekStavr(i).STUces = (1 - (1 - TekStavr(i).STUcesOsn / 10000) * (1 - TekStavr(i).STUcesKol / 10000) * (1 - TekStavr(i).STUcesDod / 10000)) * 100
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first space-separated token of the trimmed text, e.g. "1200 1300" gives "1200".
    ''' Blank input gives "". Because the text is trimmed first, a space can never be at position 0.
    ''' </summary>
    Public Shared Function PrvoKonto(ByVal wKoeKto As String) As String
        Dim TekKat As Integer
        If wKoeKto.Trim = "" Then
            Return ""
        End If
        wKoeKto = wKoeKto.Trim
        TekKat = wKoeKto.IndexOf(" ")
        If TekKat > 0 Then
            Return wKoeKto.Substring(0, TekKat)
        ElseIf wKoeKto.Length > 0 Then
            Return wKoeKto
        Else
            Return ""
        End If

    End Function
    '------------------------------------------------------------------------------------------------
    Private Shared Function NajdiPodOdArt(ByVal cnTemp As SqlConnection, ByVal wSifArt As String _
                                         , ByRef Drugo1 As String, ByRef wImaKomerc As Decimal) As Boolean
        Dim myReader As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand

        Try
            With cmd
                .Connection = cnTemp
                .CommandType = CommandType.Text
                .CommandText = "SELECT Drugo1, ImaKomerc FROM Katart WHERE Sifra_Art=@Sifra_Art"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                myReader = .ExecuteReader
            End With
            With myReader
                If .Read Then
                    Drugo1 = Konv.ObjVoStr(myReader("Drugo1"))
                    wImaKomerc = Konv.ObjVoDec(myReader("ImaKomerc"))
                End If
                .Close()
            End With
        Catch ex As Exception
            MessageBox.Show("Zemam podelbi od artikal: " + ex.Message)
            Try
                myReader.Close()
            Catch ex1 As Exception

            End Try
            Return False
        End Try
        Return True
    End Function
End Class
