' Loads sales documents for an organisational unit or a group of units, a date range and up to
' four document types (or one document group) through the stored procedure sp_Pregl_Dokr_Prev into
' the editable grid MojList, so that a carrier can be assigned to each document. NacrtajEkran
' builds the controls and grid columns, DrugoLoad fills defaults from configuration, and
' Raspredelba calls ZemiFakturi to reload the grid. Typing a mark key in the plus column, or
' changing the carrier code, marks a row with "+" through MarkUslovno, which also locks the filter
' controls. IzvrsiObrabotka then writes every marked row with BazaDokr.PostaviPrevoznik and
' reloads. When wVnesiUpl is "D" or "B", VnesiSeZaFin also posts a payment and a carrier cash
' receipt per fiscal document, each inside its own transaction on the shared connection cn. Most
' other buttons pass the current filters to IzvMater report routines, and every grid value is read
' back by column name with MojList.Pole.
Imports WTrgP.modPrv

Imports System.Data.SqlClient
Imports FiscProj

Partial Public Class ObrZbMarkPrev
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' The base ObrOpst receives an empty first argument and AktMoznost; the controls themselves
    ''' are laid out in the NacrtajEkran override, not in this constructor.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Call InitializeComponent()
    End Sub


#Region "Deklaracii za Raspredelba"

    '---------- Deklaraciji za formata ---------

    '------ Promenlivi za konfiguracija ------
    Private wVnesiUpl As String = TekParam.ZemiStr("VnesiUplPriTovListi")
    ''' <summary>
    ''' These configuration values are read once, when the form instance is created. wVnesiUpl set
    ''' to "D" or "B" adds the nalog number fields and the payment buttons, and "B" also skips
    ''' fiscal printing in VnesiFin1Dok. A non-empty wMarkPrevZaGrOe presets the group of units in
    ''' DrugoLoad.
    ''' </summary>
    Private wMarkPrevZaGrOe As String = TekParam.ZemiStr("MarkPrevZaGrOe").Trim
    ''' <summary>
    ''' Code of the document type used for payments: NajdiDok_TekNal loads this type to get its
    ''' nalog code and konto, and SpremiUpl stamps it as Sifra_Dok on every new payment document.
    ''' </summary>
    Private wSifDokUpl As String = "390"
    ''' <summary>
    ''' When this is "D", cmdPecArtZaPrev passes DaNe.Da as wDaliDetAmbal to the article report; any
    ''' other value passes DaNe.Ne.
    ''' </summary>
    Private AmbalPoDok As String = TekParam.ZemiStr("PrikAmbal").Trim
    ''' <summary>
    ''' Default for txtKopiiFra; NacrtajEkran uses it only when it is above zero, so 0 or a negative
    ''' value gives "1" and 3 gives "3".
    ''' </summary>
    Private DefKopiiFra As Integer = TekParam.ZemiInt("DefKopii_MarkPrevFra")
    ''' <summary>
    ''' "D" switches the whole form to the single group code txtGrDok instead of the four type
    ''' fields, and this switch governs layout, defaults, query parameters, locking and
    ''' FormListaDok.
    ''' </summary>
    Private MarkPrevDokPoGrp As String = TekParam.ZemiStr("MarkPrevDokPoGrp").Trim
    ''' <summary>
    ''' Fallback group code, used by DrugoLoad only when Zemi.ZemiKonfig returns nothing for the
    ''' same key.
    ''' </summary>
    Private wMarkPrevZaGrDok As String = TekParam.ZemiStr("MarkPrevZaGrDok").Trim
    '------ Promenlivi za State machine (cepnato.....) --------

    ' promenliva bGridAktiven e TRUE dokolku e aktivirana tabelata a 
    ' e FALSE dokolku se najde vo nekoj od panelitea Gore
    ' (se kontroliraat dodek se dodeluvaat handleri za da se setira 
    ' ovaa promenliva)
    Private bGridAktiven As Boolean = False
#End Region


#Region "Controls"

    ''' <summary>
    ''' One error provider shared by all the code fields; NacrtajEkran sets its ContainerControl to
    ''' this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Both wait messages stay Nothing until DrugoLoad creates them. PorakaCekajTemp (printing
    ''' level) wraps report and print calls, and PorakaCekajPredl (Opasno level) wraps Raspredelba.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor

    Private lblSifOe, lblSifGrOe As New Label
    Private lblSifDok, lblSifDok2, lblSifDok3, lblSifDok4 As New Label
    Private lblDatumPrev As New Label
    Private lblSifraPrevStavi, lblSifraPrevFilter, lblMarkirani, _
        lblMarkiraniOpis, lblIzberi As New Label
    Private lblImeOe, lblImeGrOe, lblImeDok, lblImeDok2, lblImeDok3, lblImeDok4, _
        lblImePrevStavi, lblImePrevFilter As New Label
    ''' <summary>
    ''' The two carrier fields have separate roles. txtSifraPrevFilter restricts the loaded rows in
    ''' modes D, S and U and is passed to reports. txtSifraPrevStavi is the carrier copied into a
    ''' row when a mark key is pressed in the plus column.
    ''' </summary>
    Private WithEvents txtSifraPrevStavi As New TugaSifra("Prevoznik", 6, lblImePrevStavi, GreskaProv)
    Private WithEvents txtSifraPrevFilter As New TugaSifra("Prevoznik", 6, lblImePrevFilter, GreskaProv)
    ''' <summary>
    ''' ZemiFakturi refuses to query unless at least one of these two is filled, and it sends each
    ''' one only when it is non-empty.
    ''' </summary>
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtSifGrOe As New TugaSifra("GrOrg", 6, lblImeGrOe, True, GreskaProv)
    ''' <summary>
    ''' These four fields are used only when MarkPrevDokPoGrp is not "D". DrugoLoad fills them in
    ''' order from mark_prev_tipd, and ZemiFakturi and FormListaDok skip the empty ones.
    ''' </summary>
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifDok2 As New TugaSifra("TipDok", 3, lblImeDok2, GreskaProv)
    Private WithEvents txtSifDok3 As New TugaSifra("TipDok", 3, lblImeDok3, GreskaProv)
    Private WithEvents txtSifDok4 As New TugaSifra("TipDok", 3, lblImeDok4, GreskaProv)
    ''' <summary>
    ''' Date range of the query. txtDatPrevDo is also the date of the nalog that NajdiTekNal reuses
    ''' or creates.
    ''' </summary>
    Private WithEvents txtDatumPrev As New DatumTextBox
    Private WithEvents txtDatPrevDo As New DatumTextBox
    Private lblSifKomerc, lblImeKomerc As New Label
    Private WithEvents txtSifKomerc As New TugaSifra("Patnici", lblImeKomerc, Nothing, True)
    Private lblTezOp, lblVolOp As New Label
    ''' <summary>
    ''' Total labels: ZemiFakturi fills them from every loaded row in mode D only, and PresmZbirovi
    ''' refills them from the "+" rows after each key in the plus column. Weight is shown divided by
    ''' 1000.
    ''' </summary>
    Private lblTezina, lblVolumen As New Label
    Private lblIsporaka As New Label
    Private txtIsporaka As New StrTextBox(1, "", True, Nothing)
    Private lblRaspr, lblLista As New Label
    ''' <summary>
    ''' cmdRaspr also acts as a lock flag. Raspredelba exits while it is disabled, marking a row
    ''' disables it through OvozmoziKontroli, and CistPregled reads its state to detect marks that
    ''' have not been saved.
    ''' </summary>
    Private WithEvents cmdRaspr As New System.Windows.Forms.Button
    Private WithEvents cmdSiteIsprat As New System.Windows.Forms.Button
    Private WithEvents cmdSiteMarkirani As New System.Windows.Forms.Button
    Private WithEvents cmdLista As New System.Windows.Forms.Button
    Private WithEvents cmdListaSite As New System.Windows.Forms.Button
    Private WithEvents cmdListaMarkirani As New System.Windows.Forms.Button
    Private WithEvents cmdFiskIUpl As New System.Windows.Forms.Button
    Private WithEvents cmdBezUplSoPrev As New System.Windows.Forms.Button
    Private WithEvents cmdPecArtZaPrev As New System.Windows.Forms.Button
    Private lblBrNal As New Label
    ''' <summary>
    ''' Optional explicit nalog numbers, for the payment and for the carrier cash receipt. When a
    ''' field is empty, NajdiTekNal reuses or creates a nalog for txtDatPrevDo instead.
    ''' </summary>
    Private WithEvents txtBrNalUpl As New NumTextBox
    Private WithEvents txtBrNalKas As New NumTextBox
    Private WithEvents cmdPecTranspNal As New System.Windows.Forms.Button


    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox


    ''' <summary>
    ''' Editor controls of the grid: NacrtajEkran binds each one to a named column, and handlers
    ''' read the current row through their text, for example txtDokrID and txtSifPrevStar in
    ''' txtPlus_KeyPress.
    ''' </summary>
    Private WithEvents txtPlus As New OpstTextBox
    Private txtImePrev As New OpstTextBox
    Private WithEvents txtSifPrev As New TugaSifra("Prevoznik", 6, txtImePrev, Nothing)
    ''' <summary>
    ''' Holds the carrier the row had when loaded (column besesifprev); MarkUslovno compares it with
    ''' txtSifPrev to decide whether the row is marked.
    ''' </summary>
    Private txtSifPrevStar As New OpstTextBox
    Private txtOeDokBroj As New WTrgP.OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private WithEvents txtIznos As New NumTextBox
    Private txtSifKup, txtSifObj As New OpstTextBox
    Private txtImeKup, txtImeGrad, txtAdresa, txtPatnik, txtOe, txtDok, _
        txtBroj, txtDokrID As New OpstTextBox
    Private txtTezina As New NumTextBox
    Private txtVolumen As New OpstTextBox


    Private txtOpis As New OpstTextBox

    '-- numeric controls--
    Private bIznosFormat As String
    ''' <summary>
    ''' Format strings handed to PostaviFormat in PostaviNumParam and used by ToString for the
    ''' amount and weight values.
    ''' </summary>
    Private bTezinaFormat As String


    Private lblKopiiFra As New Label
    Private txtKopiiFra As New NumTextBox

    Private lblPod1, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private pnlStavki As New Panel
    Private bPoslKopce As String = "S"

    Private lblPodr As New Label
    ''' <summary>
    ''' Ordering choice. ZemiFakturi maps positions 1 to 4 of this list to P, D, K and A, and any
    ''' other position keeps G.
    ''' </summary>
    Private WithEvents lstPodr As New OpstListBox

    Private WithEvents cmdTovarenList As New System.Windows.Forms.Button
    Private WithEvents cmdPecMatDok As New System.Windows.Forms.Button
    Private WithEvents cmdPecSiteMatDok As New System.Windows.Forms.Button
    Private WithEvents cmdZbTovList As New System.Windows.Forms.Button

    Private lblImeGrDok, lblGrDok As New Label
    ''' <summary>
    ''' The group code is trimmed and upper-cased before every use; DodajTipDokOdGrupa expands it
    ''' into document types.
    ''' </summary>
    Private WithEvents txtGrDok As New WTrgP.TugaSifra("GrDok", 3, lblImeGrDok, True, Nothing)

    ''' <summary>
    ''' When this is "D", the tovaren list report (mode T) first opens PU to collect extra text,
    ''' which is passed as DopTekstTovL.
    ''' </summary>
    Private DopTekst_MarkTovL As String = TekParam.ZemiStr("DopTekst_MarkTovL").Trim
    Private PU As New NasPanelPopUpSlTekst(5, 50, "N")

    Private WithEvents cmdPecDokHrana As New System.Windows.Forms.Button

    ''' <summary>
    ''' Declared WithEvents and assigned only in NacrtajEkran, so MojList_VoNovaRedica is connected
    ''' once the list is created, and the list is Nothing before that.
    ''' </summary>
    Private WithEvents MojList As NasLstEd

#End Region

    ''' <summary>
    ''' Hooks for the base form: empty processing name, no extra options, and cancel enabled, which
    ''' routes to IzvrsiPonistuvanje.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Builds the upper group box with the DodPole helpers, then nudges several controls by fixed
    ''' pixel offsets that assume the positions those helpers produced, then builds the grid panel.
    ''' Moving or resizing one field can therefore misplace the controls adjusted after it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        Call OpstiPodatociForma("prazen", TocnaVisina(), fontTekNum, 9, 880)

        Call SetirajParamForma(TipoviMaski.Gusta)

        Call NovGroup(grboxOsn)
        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")
        Call DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 18)
        Call DodPoleDesnoOpis("p-gr_orged", 6, lblSifGrOe, txtSifGrOe, lblImeGrOe, 15)
        Call DodPoleDesno("p-isp_broj", 2, lblIsporaka, txtIsporaka)

        ' Group mode shows only txtGrDok. Type mode shows four code fields: the first two with
        ' labels, and the third and fourth (with their name labels) added without labels and
        ' realigned further below.
        If MarkPrevDokPoGrp = "D" Then
            Call DodPoleOpis("m-grdok", 5, lblGrDok, txtGrDok, lblImeGrDok, 20)
        Else
            Call DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 9)
            Call DodPoleDesnoOpis("prazen", 3, lblSifDok2, txtSifDok2, lblImeDok2, 9)
            Call DodPoleDesnoBezLbl(3, txtSifDok3, lblSifDok, 20)
            Call DodPoleDesnoBezLbl(12, lblImeDok3, lblSifDok, 25)
            Call DodPoleDesnoBezLbl(3, txtSifDok4, lblSifDok, 30)
            Call DodPoleDesnoBezLbl(12, lblImeDok4, lblSifDok, 35)
        End If

        Call DodPoleOpis("p-komerc", 3, lblSifKomerc, txtSifKomerc, lblImeKomerc, 15)
        Call DodPoleDesno("tezina", 7, lblTezOp, lblTezina)
        Call DodPoleDesno("p-volumen", 7, lblVolOp, lblVolumen)

        ' Fixed pixel shifts move the volume label and value to the right of the weight pair; the
        ' two total labels get a beige background.
        lblVolOp.Left += 220
        lblVolOp.Width -= 50
        lblVolumen.Left += 170
        lblVolumen.BackColor = Color.Beige
        lblTezina.BackColor = Color.Beige
        lblTezOp.TextAlign = ContentAlignment.MiddleRight


        ' Type mode only: the second code field is aligned under the group-unit column, the third
        ' under txtSifGrOe, and the fourth after the third field's name label. AutoSize is
        ' switched off so the name labels keep the width given by the layout.
        If MarkPrevDokPoGrp <> "D" Then
            lblSifDok2.Width = 1
            txtSifDok2.Left = lblSifGrOe.Left
            lblImeDok2.Left = txtSifDok2.Left + txtSifDok2.Width + 5

            txtSifDok3.Location = New Point(txtSifGrOe.Location.X, txtSifDok3.Location.Y)
            txtSifDok3.BringToFront()
            lblImeDok3.Left = txtSifDok3.Left + txtSifDok3.Width + 5

            txtSifDok4.Left = txtSifDok3.Left + txtSifDok3.Width + 5 + lblImeDok3.Width
            lblImeDok4.Left = txtSifDok4.Left + txtSifDok4.Width + 5

            lblImeDok.AutoSize = False
            lblImeDok2.AutoSize = False
            lblImeDok3.AutoSize = False
            lblImeDok4.AutoSize = False
        End If


        Call DodPole("datum", 8, lblDatumPrev, txtDatumPrev)
        Call DodPoleDesnoBezLbl(8, txtDatPrevDo, lblDatumPrev, 23)
        ' A single label covers both date boxes, so the resource text is appended to it.
        lblDatumPrev.Text = lblDatumPrev.Text.Trim + " " + resTek.GetStrRob("p-od_do")

        ' The nalog number fields exist only in the payment modes; txtBrNalKas is aligned with the
        ' column of lblVolumen.
        If wVnesiUpl = "D" OrElse wVnesiUpl = "B" Then
            Call DodPoleDesno("br-nal-upl-kas", 6, lblBrNal, txtBrNalUpl)
            Call DodPoleDesnoBezLbl(6, txtBrNalKas, lblBrNal, 48)
            lblBrNal.Left += 77
            txtBrNalUpl.Left += 77
            txtBrNalKas.Left = lblVolumen.Left

        End If


        Call DodPoleOpis("od-prevoznik", 6, lblSifraPrevFilter, txtSifraPrevFilter, lblImePrevFilter, 30)

        ' The caption of this field comes from AltIm.NajdiOpcImeMaska("meni-kdr1") rather than
        ' from a fixed resource key.
        Call DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)


        ' cmdBezUplSoPrev is added only in the payment modes, and it loads the grid with mode U.
        If wVnesiUpl = "D" OrElse wVnesiUpl = "B" Then
            Call DodPoleDesnoBezLbl(15, cmdBezUplSoPrev, lblPod1, 46)
            cmdBezUplSoPrev.Text = resTek.GetStrRob("mark-bezupl")
            cmdBezUplSoPrev.TabStop = False
            cmdBezUplSoPrev.Left += 180
        End If

        ' cmdRaspr loads rows that have no carrier (mode N), the same load that F4 triggers.
        Call DodPole("prazen", 15, lblRaspr, cmdRaspr)
        cmdRaspr.Text = resTek.GetStrRob("site-nemarkir") + " (F4)"

        Call DodPoleDesnoBezLbl(15, cmdSiteIsprat, lblRaspr, 30)
        cmdSiteIsprat.Text = resTek.GetStrRob("site-ispratnici")
        Call DodPoleDesnoBezLbl(15, cmdSiteMarkirani, lblRaspr, 46)
        cmdSiteMarkirani.Text = resTek.GetStrRob("site-markirani")

        ' cmdPecDokHrana is added only when komdok_hrana_odmapec is "D", placed right after
        ' cmdSiteMarkirani and raised above overlapping controls.
        If TekParam.ZemiStr("komdok_hrana_odmapec") = "D" Then
            Call DodPoleDesnoBezLbl(15, cmdPecDokHrana, lblLista, 70)
            cmdPecDokHrana.Text = resTek.GetStrRob("kom-dok-hrana")
            cmdPecDokHrana.TabStop = False
            cmdPecDokHrana.Left = cmdSiteMarkirani.Left + cmdSiteMarkirani.Width
            cmdPecDokHrana.Width += 10
            cmdPecDokHrana.BringToFront()
        End If

        ' The ordering list is moved under the carrier filter column and brought to the front
        ' because it overlaps the neighbouring fields.
        Call DodPoleDesno("p-podr", 9, lblPodr, lstPodr)
        lblPodr.Width -= 70
        lblPodr.Height -= 8
        lblPodr.Left = lblSifraPrevFilter.Left
        lstPodr.Left = lblPodr.Left + lblPodr.Width + 5
        lblPodr.BringToFront()
        lstPodr.BringToFront()


        Call DodPoleOpis("stavi-prevoznik", 6, lblSifraPrevStavi, txtSifraPrevStavi, lblImePrevStavi, 30)

        ' At most one of the two buttons is added: the fiscal/payment button in the payment modes,
        ' otherwise the transport-nalog button when prevoz_dokr is "D".
        If wVnesiUpl = "D" OrElse wVnesiUpl = "B" Then
            Call DodPoleDesnoBezLbl(15, cmdFiskIUpl, lblSifraPrevStavi, 46)
            cmdFiskIUpl.Text = resTek.GetStrRob("p-fisc")
            cmdFiskIUpl.TabStop = False
        ElseIf TekParam.ZemiStr("prevoz_dokr") = "D" Then
            Call DodPoleDesnoBezLbl(30, cmdPecTranspNal, lblSifraPrevStavi, 46)
            cmdPecTranspNal.Text = resTek.GetStrRob("pec-transp-nalozi")
            cmdPecTranspNal.TabStop = False

        End If

        Call DodPoleDesnoBezLbl(15, cmdPecMatDok, lblSifraPrevStavi, 60)
        cmdPecMatDok.Text = resTek.GetStrRob("pec-mat-dok")
        cmdPecMatDok.TabStop = False

        Call DodPoleDesnoBezLbl(15, cmdPecSiteMatDok, lblSifraPrevStavi, 74)
        cmdPecSiteMatDok.Text = resTek.GetStrRob("pec-site-mat-dok")
        cmdPecSiteMatDok.TabStop = False


        ' The copies field sits just above cmdPecSiteMatDok, and its value is read by both
        ' document-print buttons.
        Call DodPoleDesno("p-br_kopii", 3, lblKopiiFra, txtKopiiFra)
        lblKopiiFra.Left = cmdPecSiteMatDok.Left + 9
        lblKopiiFra.Top = cmdPecSiteMatDok.Top - txtKopiiFra.Height
        lblKopiiFra.TextAlign = ContentAlignment.MiddleRight
        txtKopiiFra.Left = lblKopiiFra.Left + lblKopiiFra.Width + 4
        txtKopiiFra.Top = lblKopiiFra.Top
        If DefKopiiFra > 0 Then
            txtKopiiFra.Text = DefKopiiFra.ToString("0")
        Else
            txtKopiiFra.Text = "1"
        End If

        Call DodPole("prazen", 15, lblLista, cmdLista)
        cmdLista.Text = resTek.GetStrRob("pregled-nemarkirani")
        cmdLista.TabStop = False
        Call DodPoleDesnoBezLbl(15, cmdListaSite, lblLista, 30)
        cmdListaSite.Text = resTek.GetStrRob("pregled-site")
        cmdListaSite.TabStop = False
        Call DodPoleDesnoBezLbl(15, cmdListaMarkirani, lblLista, 46)
        cmdListaMarkirani.Text = resTek.GetStrRob("pregled-markirani")
        cmdListaMarkirani.TabStop = False
        Call DodPoleDesnoBezLbl(15, cmdTovarenList, lblLista, 60)
        cmdTovarenList.Text = resTek.GetStrRob("tovarenlist")
        cmdTovarenList.TabStop = False


        ' This button is repositioned to the start of the carrier column and drawn over the
        ' controls it overlaps.
        Call DodPoleDesnoBezLbl(13, cmdPecArtZaPrev, lblLista, 30)
        cmdPecArtZaPrev.Text = resTek.GetStrRob("p-prik_art")
        cmdPecArtZaPrev.TabStop = False
        cmdPecArtZaPrev.Left = lblSifraPrevStavi.Left
        cmdPecArtZaPrev.BringToFront()


        Call DodPoleDesnoBezLbl(15, cmdZbTovList, lblLista, 74)
        cmdZbTovList.Text = resTek.GetStrRob("pec-zb-tovlist")
        cmdZbTovList.TabStop = False

        Call ZavrsiGroup(1000)

        Call NovBezGroup()


        Dim MoeFontKopceStavki As New System.Drawing.Font(fontTek, 10)
        Dim MoeFontNovaStavka As New System.Drawing.Font(fontTekNum, 10)
        Dim MoeFontListaStavki As New System.Drawing.Font(fontTekNum, 10)
        Dim MoeFontListaStavkiMal As New System.Drawing.Font(fontTekNum, 9)

        ' Fixed panel position and size; DrugoLoad widens the form and the list when the screen is
        ' wider than 1023 pixels.
        pnlStavki.Location = New Point(5, 247)

        txtSifPrev.Font = MoeFontNovaStavka
        txtOeDokBroj.Font = MoeFontNovaStavka
        txtDatum.Font = MoeFontNovaStavka
        txtPlus.Font = MoeFontNovaStavka
        txtIznos.Font = MoeFontNovaStavka

        pnlStavki.Size = New Size(1100, 280)

        ' The list is created here, not at declaration, so anything that touches MojList before
        ' NacrtajEkran runs finds Nothing.
        MojList = New NasLstEd("MojListZbPrev", 1, 5, 1000, 260, Nothing, True, MoeFontListaStavki, MoeFontKopceStavki)

        With MojList
            .TabIndex = 0

            .MozeBrisenjeRed = True

            Call .PocniCrtanje()
            .SpecFontKoloni = True

            ' The column order must match the 20-slot ArrPom built for each row in ZemiFakturi:
            ' plus 0, sifprev 1, besesifprev 2, imeprev 3, oedokbroj 4, datum 5, iznos 6, sifkup
            ' 7, sifobj 8, imekup 9, adresa 10, imegrad 11, patnik 12, sifoe 13, sifdok 14, brdok
            ' 15, dokrid 16, tezina 17, volumen 18, opis 19. The zero-width columns carry keys and
            ' values that are later read back by name.
            Call .DodajKolona("plus", "", txtPlus, 18, False)


            ' Only plus, sifprev and opis are added with False as the fifth argument. The sifprev
            ' column registers txtSifPrev_Izlez, which re-evaluates the row mark through
            ' MarkUslovno.
            Call .DodajKolona("sifprev", resTek.GetStrRob("prevoznik"), txtSifPrev, 60, False, AddressOf txtSifPrev_Izlez)
            Call .DodajKolona("besesifprev", "", txtSifPrevStar, 0, True)
            Call .DodajKolona("imeprev", resTek.GetStrRob("m-imeprev"), txtImePrev, 120, True)

            Call .DodajKolona("oedokbroj", resTek.GetStrRob("p-faktura"), txtOeDokBroj, 90, True)
            Call .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 90, True)
            Call .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 75, True)

            Call .DodajKolona("sifkup", "", txtSifKup, 0, True)
            Call .DodajKolona("sifobj", "", txtSifObj, 0, True)
            Call .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 320, True)
            Call .DodajKolona("adresa", resTek.GetStrRob("m-adresa"), txtAdresa, 75, True)
            Call .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True)
            Call .DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True)

            Call .DodajKolona("sifoe", "", txtOe, 0, True)
            Call .DodajKolona("sifdok", "", txtDok, 0, True)
            Call .DodajKolona("brdok", "", txtBroj, 0, True)
            Call .DodajKolona("dokrid", "", txtDokrID, 0, True)

            Call .DodajKolona("tezina", "", txtTezina, 0, True)
            Call .DodajKolona("volumen", "", txtVolumen, 0, True)

            Call .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 50, False)

            Call .DodajRedica()
            Call .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the callback routine for the list.
            Call .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With


        ' Only the controls added to the panel here are visited by DodajHandleri, so
        ' txtSifPrevStar, txtSifKup and txtSifObj get no Enter handler.
        Call pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtSifPrev, _
            txtImePrev, _
            txtOeDokBroj, _
            txtDatum, txtDatum.DatumBox, txtIznos, txtImeKup, _
            txtAdresa, txtImeGrad, txtOe, txtDok, txtBroj, txtDokrID, txtTezina, txtVolumen, txtOpis})

        Controls.AddRange(New Control() {pnlStavki})

        Call ZavrsiNovBezGroup()


        ' Handlers are attached last because DodajHandleri walks the child controls as they exist
        ' at the time of the call.
        Call DodajHandleri()


        Call MojList.Pocni()

        ' The plus column holds a single character: "+" for a marked row, or a blank.
        txtPlus.MaxLength = 1

    End Sub
    ''' <summary>
    ''' Runs after NacrtajEkran: it sets the default units and document types, creates the wait
    ''' messages, sizes the form for the screen, fills the ordering list and puts focus on the
    ''' carrier filter.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        txtSifOe.Text = SpecFixOrg
        txtSifOe.Enabled() = False

        txtSifGrOe.Enabled() = False

        Dim wDefOrgEd As String

        ' The default unit is SpecFixOrg, unless replaced by "5" for Telnevex or by mark_fors_oe,
        ' where "N" clears it and any other value sets it.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            txtSifOe.Text = "5"
        Else
            wDefOrgEd = TekParam.ZemiStr("mark_fors_oe").Trim
            If wDefOrgEd = "N" Then
                txtSifOe.Text = ""
            ElseIf wDefOrgEd <> "" Then
                txtSifOe.Text = wDefOrgEd
            End If

        End If

        ' A configured group of units replaces the empty default and re-enables the unit field
        ' that was locked above.
        If wMarkPrevZaGrOe <> "" Then
            txtSifGrOe.Text = wMarkPrevZaGrOe
            txtSifOe.Enabled() = True
        End If

        ' For one specific KojaFirma value the group-unit field stays editable.
        If TekParam.KojaFirma.Trim() = "ELBELIA" Then txtSifGrOe.Enabled() = True


        ' Zemi.ZemiKonfig takes precedence over the value read at construction, and the field is
        ' enabled only when one of the two supplies a default.
        If MarkPrevDokPoGrp.Trim = "D" Then
            If Zemi.ZemiKonfig("MarkPrevZaGrDok").Trim <> "" Then
                txtGrDok.Text = Zemi.ZemiKonfig("MarkPrevZaGrDok").Trim
                txtGrDok.Enabled() = True
            ElseIf wMarkPrevZaGrDok <> "" Then
                txtGrDok.Text = wMarkPrevZaGrDok
                txtGrDok.Enabled() = True
            End If

        Else
            ' mark_prev_tipd is split on commas, and empty entries are skipped. Each code goes
            ' into the first empty field, and every code after the fourth overwrites field four,
            ' so "10,,20,30,40,50" leaves 10, 20, 30 and 50.
            Dim sPrevoz As String = TekParam.ZemiStr("mark_prev_tipd")
            Dim wTipd() As String
            wTipd = sPrevoz.Split(","c)
            If wTipd IsNot Nothing Then
                Dim i As Integer
                Dim wTip As String
                For i = 0 To wTipd.Length - 1
                    wTip = wTipd(i)
                    If wTip <> "" Then
                        If txtSifDok.Text = "" Then
                            txtSifDok.Text = wTip
                        ElseIf txtSifDok2.Text = "" Then
                            txtSifDok2.Text = wTip
                        ElseIf txtSifDok3.Text = "" Then
                            txtSifDok3.Text = wTip
                        Else
                            txtSifDok4.Text = wTip
                        End If
                    End If
                Next

            End If

        End If

        ' The delivery label and field are placed after the group-unit field here, once its final
        ' width is known.
        lblIsporaka.Left = txtSifGrOe.Left + txtSifGrOe.Width + 5
        txtIsporaka.Left = lblIsporaka.Left + lblIsporaka.Width + 5

        ' Created here rather than at declaration, so the button handlers depend on DrugoLoad
        ' having run.
        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        Call ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor

        ' Screens wider than 1023 pixels get the wide layout (form +620, list 1000, group box
        ' +50); narrower screens only get +380 on the form.
        Dim wSirinaEkran As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width

        If wSirinaEkran > 1023 Then
            pnlStavki.Width = 1100
            MojList.Width = 1000
            Me.Width += 620
            With grboxOsn
                .Width += 50
            End With

        Else
            Me.Width += 380
        End If

        ' Hidden, so text that NajdiTekNal and VnesiFin1Dok append to it later is kept in the
        ' control but not shown.
        TekstPoraki.Visible = False


        ' Focus starts on the carrier filter; through Pole_Enter this also leaves bGridAktiven
        ' False.
        Me.DefKontrola(True)

        Call PopolniListi()

        lblPodr.BringToFront()

    End Sub
    ''' <summary>
    ''' Five ordering entries. Their position is what ZemiFakturi reads: 0 gives G, 1 gives P, 2
    ''' gives D, 3 gives K and 4 gives A, so changing the order changes the sort sent to the
    ''' database. The empty codes are not used.
    ''' </summary>
    Private Sub PopolniListi()
        Dim MojList As New ArrayList

        lstPodr.Font = New Font(fontTekNum, 9)
        With MojList
            .Add(New ArrListBox(resTek.GetStrRob("p-po_grad"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-komerc"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-po_grad_adresa"), ""))
        End With
        With lstPodr
            .DataSource = MojList
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub
    ''' <summary>
    ''' True moves focus to the carrier filter in the upper area, False to the plus column of the
    ''' grid; the Enter handlers on those controls update bGridAktiven.
    ''' </summary>
    Private Sub DefKontrola(ByVal wGore As Boolean)
        If wGore Then
            Me.ActiveControl = txtSifraPrevFilter
        Else
            Me.ActiveControl = txtPlus
        End If
    End Sub


    ''' <summary>
    ''' Fixed form height, also passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Two handler sets: entering a qualifying control in grboxOsn sets bGridAktiven to False,
    ''' entering an OpstTextBox in pnlStavki sets it to True. Only direct children are visited.
    ''' </summary>
    Private Sub DodajHandleri()

        Call DodajHandleriBlok(grboxOsn)

        Dim MojaKontrola As Control

        For Each MojaKontrola In pnlStavki.Controls
            If TypeOf MojaKontrola Is OpstTextBox Then
                AddHandler MojaKontrola.Enter, AddressOf Me.Pole_Enter1
            End If
        Next


    End Sub


    ''' <summary>
    ''' Only OpstTextBox, DatumTextBox and Button children receive the handler; other control types
    ''' in the block leave bGridAktiven unchanged when entered.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)

        Dim MojaKontrola As Control
        For Each MojaKontrola In MojBlok.Controls
            If TypeOf MojaKontrola Is OpstTextBox OrElse _
                TypeOf MojaKontrola Is DatumTextBox OrElse _
                TypeOf MojaKontrola Is Button Then
                AddHandler MojaKontrola.Enter, AddressOf Me.Pole_Enter
            End If
        Next

    End Sub


    Private Sub Pole_Enter(ByVal sender As Object, _
        ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, _
        ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns the negation of bGridAktiven, so base preview navigation is refused while focus is
    ''' in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Raised by MojList when the current row changes; passes False to PrikSumi.
    ''' </summary>
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica


        Call PrikSumi(False)


    End Sub


    Private Sub PrikSumi(ByVal SoVkupno As Boolean)

    End Sub

    Private Sub PostaviNumParam()

        '-- Postavuvanje na num. param. za findPoTarifa komponentata --
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtTezina.PostaviFormat(3, 3, 1000000000, bTezinaFormat)

    End Sub

    ''' <summary>
    ''' Callback registered in NacrtajEkran: it passes 0 to PostaviBoja, ignores OdRed and returns
    ''' True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Dim i As Integer = 0

        MojList.PostaviBoja(i)

        Return True
    End Function


#Region "Raspredelba Markirani-Isprati"

    Private Sub ZemiFakturi(ByVal wKoiMark As String)

        Dim MojCommand As New Data.SqlClient.SqlCommand


        Dim StrSql As String

        Dim wPodred As String = "G"


        Dim wSifraPrev As String
        Dim wIme As String
        Dim wKupuvac As String
        Dim wObjekt As String
        Dim wImeKup As String
        Dim wAdresaKup As String
        Dim wGrad As String
        Dim wPatnik As String

        Dim wTezina As Decimal
        Dim wVolumen As Decimal

        Dim wIznos As Decimal
        Dim wOe As String
        Dim wBroj As String
        Dim wDatDok As DateTime
        Dim wOeBrDok As String
        Dim wDokrID As Integer
        Dim wOpis As String

        Dim ArrPom() As String

        Dim wSifdok As String

        Dim MyDataReader As SqlDataReader

        Dim MyListLine() As String

        Dim wZbirTez As Decimal
        Dim wZbirVol As Decimal


        StrSql = "sp_Pregl_Dokr_Prev"

        Dim wControlPrevoznik As String = "N"

        If txtSifOe.Text = "" AndAlso txtSifGrOe.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        '-- Ova e za da ratsvitli ArrSifTipd 
        Dim ArrSifTipd() As String = New String() {"", "", "", ""}
        ' Four type slots; wPoslTipd is the index of the last filled slot and DodajTipd appends
        ' after it. In group mode DodajTipDokOdGrupa can replace the array with one of a different
        ' size.
        Dim wPoslTipd As Integer = -1

        If MarkPrevDokPoGrp.Trim = "D" Then
            DodajTipDokOdGrupa(ArrSifTipd, wPoslTipd)
        Else
            DodajTipd(txtSifDok.Text, ArrSifTipd, wPoslTipd)
            DodajTipd(txtSifDok2.Text, ArrSifTipd, wPoslTipd)
            DodajTipd(txtSifDok3.Text, ArrSifTipd, wPoslTipd)
            DodajTipd(txtSifDok4.Text, ArrSifTipd, wPoslTipd)
        End If


        ' An empty first slot means no type was entered or expanded, so the method stops before
        ' any database call.
        If ArrSifTipd(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        ' The item at TopIndex is selected, and TopIndex decides the order code: 1 gives P, 2
        ' gives D, 3 gives K, 4 gives A, and 0 keeps G.
        Dim lstIndex As Integer = lstPodr.TopIndex
        lstPodr.SetSelected(lstIndex, True)
        If lstPodr.TopIndex = 1 Then
            wPodred = "P"
        ElseIf lstPodr.TopIndex = 2 Then
            wPodred = "D"
        ElseIf lstPodr.TopIndex = 3 Then
            wPodred = "K"
        ElseIf lstPodr.TopIndex = 4 Then
            wPodred = "A"
        End If

        ' Totals are cleared before the query, so a failed load leaves them empty.
        lblTezina.Text = ""
        lblVolumen.Text = ""
        wZbirTez = 0.0
        wZbirVol = 0.0

        Try
            ' Create the MyCommand object.
            With MojCommand
                ' Uses the shared connection cn; CommandTimeout is in seconds, so long queries are
                ' allowed 500 seconds.
                .Connection = cn
                .CommandTimeout = 500


                .CommandType = CommandType.StoredProcedure

                ' Assign the SelectCommand text.
                .Parameters.Clear()
                .CommandText = StrSql


                ' When both the unit and the group of units are filled, both parameters are sent
                ' and the procedure receives them together.
                If txtSifOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text))
                End If
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@KoiOe", txtSifGrOe.Text))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatPrevDo.Value))

                '----- Dodadeno 23.02.05. - da se prasa po ID
                Dim wPrev As String
                wPrev = txtSifraPrevFilter.Text.Trim

                If wKoiMark = "D" OrElse wKoiMark = "S" OrElse wKoiMark = "U" Then
                    If wPrev <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Prev", txtSifraPrevFilter.Text.Trim))
                End If
                ' The parameter always gets a value: mode N gives "D", D or U gives "N", and any
                ' other mode gives "S".
                If wKoiMark = "N" Then
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "D"))
                ElseIf wKoiMark = "D" OrElse wKoiMark = "U" Then
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "N"))
                Else
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "S"))
                End If

                If wKoiMark = "U" Then
                    .Parameters.Add(New SqlParameter("@BezKasiP", "D"))
                End If

                If txtSifKomerc.Text <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifKomerc.Text))

                ' An empty field is sent as DBNull; otherwise the text is converted with
                ' Konv.TxtVoInt.
                If txtPod1.Text = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo1", Konv.TxtVoInt(txtPod1.Text)))
                End If


                If wPodred = "" Then
                    .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Podred", wPodred))
                End If


                ' Group mode with a code sends only @SifGrDok. Otherwise each slot is converted to
                ' an integer, and a value of zero or less goes out as DBNull: slots
                ' "10","20","","" give 10, 20, NULL, NULL.
                If txtGrDok.Text.Trim.ToUpper <> "" AndAlso MarkPrevDokPoGrp = "D" Then
                    .Parameters.Add(New SqlParameter("@SifGrDok", txtGrDok.Text.Trim.ToUpper))
                Else
                    If Konv.TxtVoInt(ArrSifTipd(0)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt(ArrSifTipd(0))))
                    End If
                    If Konv.TxtVoInt(ArrSifTipd(1)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok2", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok2", Konv.TxtVoInt(ArrSifTipd(1))))
                    End If
                    If Konv.TxtVoInt(ArrSifTipd(2)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok3", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok3", Konv.TxtVoInt(ArrSifTipd(2))))
                    End If
                    If Konv.TxtVoInt(ArrSifTipd(3)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok4", DBNull.Value))

                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok4", Konv.TxtVoInt(ArrSifTipd(3))))
                    End If
                End If

                If txtIsporaka.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@Smena", txtIsporaka.Text.Trim))

                ' Execute the command.
                MyDataReader = .ExecuteReader()
            End With

            ' The old rows are cleared only after ExecuteReader has succeeded, so a failing query
            ' leaves the previous grid intact.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            While MyDataReader.Read()

                ' Toc200 is the amount shown in the iznos column; VnesiFin1Dok also uses Toc200
                ' for the payment and cash amounts.
                wIznos = Konv.ObjVoDec(MyDataReader.Item("Toc200"))

                wDatDok = Konv.ObjVoDate(MyDataReader.Item("Datum_Dok"))

                wOe = Konv.ObjVoStr(MyDataReader.Item("Sifra_oe"))
                wSifdok = Konv.ObjVoStr(MyDataReader.Item("Sifra_Dok"))

                wBroj = Konv.ObjVoStr(MyDataReader.Item("Broj_Dok"))

                ' The combined unit/type/number string is for display; the three raw parts also go
                ' into hidden columns because the later writes and prints need them separately.
                wOeBrDok = UnvFormat.OeDokBroj(wOe, wSifdok, wBroj)

                wDokrID = Konv.ObjVoInt(MyDataReader.Item("DokrId"))


                wKupuvac = Konv.ObjVoStr(MyDataReader.Item("Sifra_Kup"))
                wObjekt = Konv.ObjVoStr(MyDataReader.Item("Sifra_Obj"))
                wImeKup = Konv.ObjVoStr(MyDataReader.Item("ImeKup"))
                Dim wImeObj As String = Konv.ObjVoStr(MyDataReader.Item("ImeObj"))
                ' The buyer and object names are joined and trimmed: "A " and "B" give "A B", and
                ' an empty object name gives just "A".
                wImeKup = (wImeKup.Trim + " " + wImeObj).Trim
                wGrad = Konv.ObjVoStr(MyDataReader.Item("ImeGrad"))

                wPatnik = Konv.ObjVoStr(MyDataReader.Item("Sifra_Pat"))

                wAdresaKup = Konv.ObjVoStr(MyDataReader.Item("Adresa"))

                ' City and Ime_1K are joined with one space, giving the imegrad column.
                wGrad = wGrad + " " + Konv.ObjVoStr(MyDataReader.Item("Ime_1K"))

                wSifraPrev = Konv.ObjVoStr(MyDataReader.Item("Sifra_Prev"))
                wIme = Konv.ObjVoStr(MyDataReader.Item("ImePrev"))

                wTezina = Konv.ObjVoDec(MyDataReader.Item("Tezina"))
                wVolumen = Konv.ObjVoDec(MyDataReader.Item("Volumen"))


                wOpis = Konv.ObjVoStr(MyDataReader.Item("Opis"))

                ' Only mode D totals every loaded row; the other modes leave the labels empty
                ' until PresmZbirovi runs.
                If wKoiMark = "D" Then
                    wZbirTez += wTezina
                    wZbirVol += wVolumen
                End If

                ' ReDim allocates a fresh 20-slot array for each row. Slots 1 and 2 both receive
                ' the loaded carrier, and slot 2 (besesifprev) is the baseline that marking
                ' compares against.
                ReDim ArrPom(19)

                ArrPom(0) = " "
                ArrPom(1) = wSifraPrev
                ArrPom(2) = wSifraPrev
                ArrPom(3) = wIme
                ArrPom(4) = wOeBrDok
                ' Dates are shown as dd/MM/yyyy.
                ArrPom(5) = Format(wDatDok, "dd/MM/yyyy").ToString
                ArrPom(6) = wIznos.ToString(bIznosFormat)
                ArrPom(7) = wKupuvac
                ArrPom(8) = wObjekt
                ArrPom(9) = wImeKup
                ArrPom(10) = wAdresaKup
                ArrPom(11) = wGrad
                ArrPom(12) = wPatnik

                ArrPom(13) = wOe
                ArrPom(14) = wSifdok
                ArrPom(15) = wBroj
                ArrPom(16) = wDokrID.ToString
                ArrPom(17) = wTezina.ToString
                ArrPom(18) = wVolumen.ToString
                ArrPom(19) = wOpis.ToString

                MyListLine = ArrPom

                MojList.DodajRedica(MyListLine)


            End While

            MyDataReader.Close()

            ' An empty row is appended after the data rows, as in IzvrsiPonistuvanje, and drawing
            ' ends without moving focus.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

            If wKoiMark = "D" Then
                ' Weight is scaled by 1000 and rounded to three decimals (2500 becomes 2.5 before
                ' formatting); volume is only rounded to three decimals.
                lblTezina.Text = (Math.Round(wZbirTez / 1000, 3)).ToString(bTezinaFormat)
                lblVolumen.Text = (Math.Round(wZbirVol, 3)).ToString
            End If

        Catch ex As Exception

            Try
                ' The inner Try ignores a failure to close, for example when ExecuteReader itself
                ' failed and no reader was opened.
                MyDataReader.Close()
            Catch : End Try

            MessageBox.Show(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Appends wSifDok after index wKolku only while wKolku is below the array's upper bound, so
    ''' with four slots a fifth code is ignored. An empty or blank code is skipped, and the stored
    ''' value is the untrimmed argument. Example: wKolku -1 and "10" give slot 0 = "10" and wKolku
    ''' 0.
    ''' </summary>
    Public Shared Sub DodajTipd(ByVal wSifDok As String, _
            ByRef acTipd() As String, ByRef wKolku As Integer)

        Dim wTip As String = wSifDok.Trim

        If wTip = "" Then Exit Sub


        If wKolku < UBound(acTipd) Then
            wKolku += 1
            acTipd(wKolku) = wSifDok
        End If

    End Sub

    ''' <summary>
    ''' F4 runs the mode N load without clearing the carrier filter, unlike cmdRaspr; mode N does
    ''' not send that filter anyway.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.F4 Then
            Call Raspredelba("N")
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' "+", "." and space are swallowed. On a row with a DokrID and a non-empty target carrier,
    ''' they copy that carrier and its name into the row and let MarkUslovno set "+" or a blank;
    ''' then focus moves to the next row. "-" blanks the mark and moves on. Any other character is
    ''' typed normally, and totals are recomputed after every key.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim KojKarakter As String

        KojKarakter = e.KeyChar

        If KojKarakter = "+" Or KojKarakter = "." Or KojKarakter = " " Then

            e.Handled = True '1.11.04.

            ' Example: a row loaded with carrier 12 and txtSifraPrevStavi 15 gets "+" and locks
            ' the filters; with txtSifraPrevStavi 12 the row is unmarked again.
            If Konv.TxtVoInt(txtDokrID.Text) > 0 AndAlso txtSifraPrevStavi.Text.Trim <> "" Then
                txtSifPrev.Text = txtSifraPrevStavi.Text
                txtImePrev.Text = lblImePrevStavi.Text
                Call MarkUslovno(txtDokrID.Text, txtSifPrevStar.Text.Trim, txtSifPrev.Text.Trim)
            End If

            Call MojList.OdiVoNarednaRedica()

        ElseIf KojKarakter = "-" Then

            txtPlus.Text = " "
            e.Handled = True
            Call MojList.OdiVoNarednaRedica()

        End If

        Call PresmZbirovi()


    End Sub
    ''' <summary>
    ''' Sums weight and volume over rows 1 to BrojNaRedici whose plus column is exactly "+"; the
    ''' weight is divided by 1000 but not rounded, and the volume is rounded to three decimals.
    ''' </summary>
    Private Sub PresmZbirovi()

        Dim wTez As Decimal = 0.0
        Dim wVol As Decimal = 0.0

        Dim i As Integer

        For i = 1 To MojList.BrojNaRedici

            If MojList.Pole("plus", i) = "+" Then
                wTez += Konv.TxtVoDec(MojList.Pole("tezina", i))
                wVol += Konv.TxtVoDec(MojList.Pole("volumen", i))
            End If


        Next

        lblTezina.Text = (wTez / 1000).ToString(bTezinaFormat)
        lblVolumen.Text = System.Math.Round(wVol, 3).ToString

    End Sub

    ''' <summary>
    ''' Grid callback for the carrier column: it re-evaluates the mark from the row's old carrier,
    ''' new carrier and DokrID, and always returns True.
    ''' </summary>
    Private Function txtSifPrev_Izlez() As Boolean

        Dim wBesePrev As String
        Dim wSegaPrev As String
        Dim wDokrid As String

        wBesePrev = txtSifPrevStar.Text.Trim
        wSegaPrev = txtSifPrev.Text.Trim
        wDokrid = txtDokrID.Text.Trim

        Call MarkUslovno(wDokrid, wBesePrev, wSegaPrev)

        Return True

    End Function

    ''' <summary>
    ''' Rows without a positive DokrID, such as the trailing empty row, are left alone. A changed
    ''' carrier sets "+" and locks the filter controls; an unchanged one clears the mark but does
    ''' not unlock.
    ''' </summary>
    Private Sub MarkUslovno(ByVal wDokrId As String, ByVal wBesePrev As String, ByVal wSegaPrev As String)
        If Konv.TxtVoInt(wDokrId) > 0 Then

            If wBesePrev <> wSegaPrev Then
                txtPlus.Text = "+"
                Call Cepnato()
            Else
                txtPlus.Text = " "
            End If
        End If
    End Sub

    Private Sub Cepnato()
        Call OvozmoziKontroli(False)
    End Sub

    ''' <summary>
    ''' Acts only when txtSifraPrevStavi is not already in the requested state, so that field serves
    ''' as the lock indicator and repeated calls do nothing. The two payment buttons are toggled
    ''' even when they were never added to the form.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)

        If txtSifraPrevStavi.Enabled <> Ovozm Then

            txtSifraPrevStavi.Enabled = Ovozm
            If MarkPrevDokPoGrp.Trim = "D" Then
                txtGrDok.Enabled = Ovozm
            Else
                txtSifDok.Enabled = Ovozm
                txtSifDok2.Enabled = Ovozm
                txtSifDok3.Enabled = Ovozm
                txtSifDok4.Enabled = Ovozm
            End If
            txtDatumPrev.Enabled = Ovozm
            txtDatPrevDo.Enabled = Ovozm
            cmdRaspr.Enabled = Ovozm
            cmdSiteIsprat.Enabled = Ovozm
            cmdSiteMarkirani.Enabled = Ovozm
            cmdFiskIUpl.Enabled = Ovozm
            cmdBezUplSoPrev.Enabled = Ovozm


        End If


    End Sub
    ''' <summary>
    ''' Disables the report buttons while a report runs so that a second one cannot start;
    ''' CistPregled re-enables them on every exit path.
    ''' </summary>
    Private Sub OvozmPregl(ByVal Ovozm As Boolean)
        cmdLista.Enabled = Ovozm
        cmdListaMarkirani.Enabled = Ovozm
        cmdListaSite.Enabled = Ovozm
        cmdTovarenList.Enabled = Ovozm
        cmdPecTranspNal.Enabled = Ovozm
        cmdZbTovList.Enabled = Ovozm
    End Sub

    ''' <summary>
    ''' The special mask mode also tested in DrugoLoad gets a shorter left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            Return New String() {"a-zb-mark-prev", _
                    "a-pregl-obicdokr", _
                    "a-zatv-den-isp"}
        Else
            Return New String() {"a-zb-mark-prev", _
                    "a-zb-prev-form", _
                    "-", _
                    "a-pregl-zbdok", _
                    "a-pregl-obicdokr", _
                    "a-KontrZbDok", _
                    "a-zatv-den-isp", _
                    "-", _
                    "a-otvzbfra"}
        End If
    End Function


    ''' <summary>
    ''' Clearing the filter also changes what later reports and cmdPecArtZaPrev receive, since they
    ''' read txtSifraPrevFilter.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        txtSifraPrevFilter.Text = ""
        Call Raspredelba("N")
    End Sub
    Private Sub cmdSiteIsprat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiteIsprat.Click
        Call Raspredelba("S")
    End Sub
    Private Sub cmdSiteMarkirani_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiteMarkirani.Click
        Call Raspredelba("D")
    End Sub

    ''' <summary>
    ''' cmdRaspr's state guards re-entry. Because marking a row disables it, F4 and the load buttons
    ''' do nothing while unsaved marks exist, until IzvrsiObrabotka or cancel unlocks. DoEvents lets
    ''' the wait message paint before the query blocks the thread.
    ''' </summary>
    Private Sub Raspredelba(ByVal wKoiMark As String)
        If Not cmdRaspr.Enabled Then Exit Sub

        cmdRaspr.Enabled = False
        PorakaCekajPredl.Javi()
        System.Windows.Forms.Application.DoEvents()

        Call ZemiFakturi(wKoiMark)
        Call PrikSumi(True)

        PorakaCekajPredl.Brisi()
        cmdRaspr.Enabled = True

        Me.ActiveControl = txtSifraPrevStavi

    End Sub

    ''' <summary>
    ''' Cancel: clears both carrier fields and the totals, resets the grid to one empty row, and
    ''' unlocks the controls, which discards every unsaved mark.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()

        txtSifraPrevFilter.Text = ""
        txtSifraPrevStavi.Text = ""

        lblTezina.Text = ""
        lblVolumen.Text = ""

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

        OvozmoziKontroli(True)

        Me.DefKontrola(True)

    End Sub
    ''' <summary>
    ''' Save: each row marked "+" with a positive DokrID is written with its new carrier, its
    ''' description and the delivery value. OvozmoziKontroli(True) must run before Raspredelba,
    ''' because Raspredelba exits while cmdRaspr is disabled. Afterwards the applied carrier becomes
    ''' the filter and the target field is cleared.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        OvozmoziKontroli(False)

        Dim i As Integer
        Me.DefKontrola(True)

        Dim wPrevBese As String
        Dim wPrevNov As String
        Dim wDokrId As Integer
        Dim wPlus As String

        Dim wZapisano As Boolean

        For i = 1 To MojList.BrojNaRedici

            wPrevBese = MojList.Pole("besesifprev", i)
            wPrevNov = MojList.Pole("sifprev", i)
            wDokrId = Konv.TxtVoInt(MojList.Pole("dokrid", i))
            wPlus = MojList.Pole("plus", i)
            If wPlus = "+" AndAlso wDokrId > 0 Then
                Dim wOe, wDok, wBroj, wOpis As String

                wOe = Konv.ObjVoStr(MojList.Pole("sifoe", i))
                wDok = Konv.ObjVoStr(MojList.Pole("sifdok", i))
                wBroj = Konv.ObjVoStr(MojList.Pole("brdok", i))
                wOpis = Konv.ObjVoStr(MojList.Pole("opis", i))
                wZapisano = BazaDokr.PostaviPrevoznik(wOe, wDok, wBroj, wPrevNov, wOpis, txtIsporaka.Text.Trim)
            End If
        Next

        OvozmoziKontroli(True)

        Call Raspredelba("N")

        txtSifraPrevFilter.Text = txtSifraPrevStavi.Text
        txtSifraPrevStavi.Text = ""

    End Sub

    ''' <summary>
    ''' Prints every grid row with a positive DokrID f3_kopii times, one copy per call; Izbor.Opcii
    ''' offers the configured count first, and cancelling prints nothing. A count of zero skips the
    ''' inner loop.
    ''' </summary>
    Private Sub cmdPecDokHrana_Click(sender As Object, e As EventArgs) Handles cmdPecDokHrana.Click

        Dim ubrriobjekti = MojList.BrojNaRedici

        Dim i As Integer
        Dim wDokrId As Integer

        Dim f3_kopii As Integer
        Dim f As Integer


        Dim wOePrevoz, wDok, wBroj As String

        f3_kopii = TekParam.ZemiInt("f3_komdok_hrana_kopii")

        Try

            If Izbor.Opcii("pec-dokumenti", "kolku-komdok-hrana", f3_kopii) Then

                For i = 1 To ubrriobjekti


                    wDokrId = Konv.TxtVoInt(MojList.Pole("dokrid", i))

                    If wDokrId > 0 Then

                        wOePrevoz = Konv.ObjVoStr(MojList.Pole("sifoe", i))
                        wDok = Konv.ObjVoStr(MojList.Pole("sifdok", i))
                        wBroj = Konv.ObjVoStr(MojList.Pole("brdok", i))
                        Application.DoEvents()
                        For f = 1 To f3_kopii
                            Call IzvMater.KomercDokHrana("P", wOePrevoz, wDok, _
                                    wBroj, False, 1)
                        Next
                    End If
                Next i
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub


    Private Sub cmdLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLista.Click
        Call CistPregled("N")
    End Sub
    Private Sub cmdTovarenList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTovarenList.Click
        Call CistPregled("T")
    End Sub
    Private Sub cmdListaMarkirani_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListaMarkirani.Click
        Call CistPregled("D")
    End Sub
    Private Sub cmdLista_Site(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListaSite.Click
        Call CistPregled("S")
    End Sub
    ''' <summary>
    ''' Before a report, unsaved marks (shown by a disabled cmdRaspr) must be saved: refusing the
    ''' prompt aborts, accepting runs IzvrsiObrabotka, which reloads the grid and moves the applied
    ''' carrier into the filter. The carrier filter is passed only for modes D, S and T, and mode T
    ''' also uses order T and the optional extra text.
    ''' </summary>
    Private Sub CistPregled(ByVal wKoiMark As String)

        Dim wKojPodred As String

        Dim wIsp As String = txtIsporaka.Text

        Call OvozmPregl(False)


        If cmdRaspr.Enabled = False Then
            If Not Msg.Norrelor("prvo-obrabotka", DaNe.Da, True) Then
                OvozmPregl(True) 'ovozm.k 
                Exit Sub
            End If
            Call IzvrsiObrabotka()

        End If

        Dim wStrSifPrevoz As String = txtSifraPrevFilter.Text.Trim

        If (wKoiMark <> "D" AndAlso wKoiMark <> "S" AndAlso wKoiMark <> "T") OrElse wStrSifPrevoz = "" Then
            wStrSifPrevoz = ""
        End If

        Dim wListaDok As String
        Call FormListaDok(wListaDok)

        wKojPodred = "D"

        If wKoiMark = "T" Then wKojPodred = "T"

        Dim DopTekstTovL As String
        DopTekstTovL = ""


        If DopTekst_MarkTovL = "D" AndAlso wKojPodred = "T" Then

            PU.Location = New Point(100, 0)
            PU.ShowDialog()
            DopTekstTovL = PU.STekst

        End If

        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()

        Try

            IzvMater.PregZbDokr("E", txtSifOe.Text, txtDatumPrev.Value, txtDatPrevDo.Value, _
                "", "", wListaDok, wStrSifPrevoz, wKoiMark, wKojPodred, DaNe.Da, DaNe.Da, _
                "", "", "", Podreduvanje.Nema, txtSifKomerc.Text, "", DaNe.Ne, "", "", _
                "", DopTekstTovL, wIsp)
        Catch ex As Exception

            MsgBox(ex.Message)

        End Try


        PorakaCekajTemp.Brisi()

        OvozmPregl(True)

        Call Me.DefKontrola(False)

    End Sub

#End Region



#Region "Fin. vnesi od fiskalna - nov pristap"

    ''' <summary>
    ''' Loads the payment document type to get its nalog code and konto, then either checks the
    ''' explicitly entered nalog number or finds or creates the current nalog for txtDatPrevDo. Any
    ''' failure returns False, and VnesiSeZaFin then aborts.
    ''' </summary>
    Private Function NajdiDok_TekNal(ByRef wPodZaUpl As PodZaUpl) As Boolean

        Dim wErr As Greski

        Dim MBazaTipDok As New BazaTipDok
        Dim MBazaBrNal As New BazaBrNal

        Try

            If Not MBazaTipDok.Podigni(wSifDokUpl, PodigniOpcii.Postoecki, wErr) Then
                MessageBox.Show("Ne postoi tip dok. " + wSifDokUpl + " (postakata ne moze da prodolzi)")
                Return False
            End If

            wPodZaUpl.Sifra_Nal = MBazaTipDok.Sifra_Nal.ToString
            ' Split with no arguments splits on whitespace, so only the first word of KoeKto
            ' becomes the konto: "A B" gives "A".
            Dim ArrPom() As String = MBazaTipDok.KoeKto.Split

            wPodZaUpl.Kto = ArrPom(0).Trim

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        If txtBrNalUpl.Text.Trim <> "" Then

            Return ProvPoDadenBrNal(wPodZaUpl, MBazaTipDok.Sifra_Nal.ToString, _
                    txtBrNalUpl.Text)
        Else
            Return NajdiTekNal(wPodZaUpl, MBazaTipDok.Sifra_Nal.ToString)
        End If


    End Function
    ''' <summary>
    ''' VoRed is False until the nalog has loaded and is open. VnesiSeZaFin ignores the return value
    ''' for carriers and relies on VoRed, so it must stay False on every failure path.
    ''' </summary>
    Private Function ProvPoDadenBrNal(ByRef wPodZaUpl As PodZaUpl, _
            ByVal wSifNal As String, ByVal wBrNal As String) As Boolean

        Dim wErr As Greski
        Dim MBazaNalozi As New BazaNalozi

        Try
            wPodZaUpl.VoRed = False

            wPodZaUpl.Sifra_Nal = wSifNal
            With MBazaNalozi
                .Odnovo()
                .Sifra_Nal = wPodZaUpl.Sifra_Nal
                .Broj_Nal = Konv.TxtVoInt(wBrNal)

                If Not .Podigni(True, PodigniOpcii.Postoecki, wErr) Then
                    'IMA GRESKA 
                    MessageBox.Show("NE MO@E DA SE PODIGNE NALOGOT " + wPodZaUpl.Sifra_Nal + "/" + wBrNal)
                    Return False
                End If
                ' A given nalog number must exist and must not be booked (Sts_kniz "D"). A booked
                ' one is reported in a message box, since DrugoLoad hides TekstPoraki, and rejected.
                If .Sts_kniz = "D" Then
                    MessageBox.Show("NALOGOT " + wPodZaUpl.Sifra_Nal + "/" + wBrNal + _
                                " E ZATVOREN I NE MOZE DA SE VNESUVA")
                    Return False
                End If
                wPodZaUpl.Broj_nal = wBrNal
                wPodZaUpl.Datum_Nal = MBazaNalozi.Datum_Nal
                wPodZaUpl.VoRed = True
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' sp_DajNalogZaDatum returns the latest nalog number of this type and its date. A date equal
    ''' to txtDatPrevDo reuses that nalog; otherwise the following numbers are probed until one
    ''' fails to load, and that number is saved as a new open nalog dated txtDatPrevDo. Example: 41
    ''' with an older date tries 42, and if 42 exists, creates 43.
    ''' </summary>
    Private Function NajdiTekNal(ByRef wPodZaUpl As PodZaUpl, ByVal wSifNal As String) As Boolean

        Dim wErr As Greski

        Dim MBazaNalozi As New BazaNalozi
        Dim wCommand As New SqlClient.SqlCommand


        Try
            wPodZaUpl.VoRed = False


            With wCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajNalogZaDatum"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal))
                .Parameters.Add(New SqlParameter("@Datum_Nal", txtDatPrevDo.Value))
                .Parameters.Add(New SqlParameter("@Broj_Nal", SqlDbType.Int))
                .Parameters("@Broj_Nal").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Tek_Datum_Nal", SqlDbType.DateTime))
                .Parameters("@Tek_Datum_Nal").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                Dim wDatNal As DateTime = Konv.ObjVoDate(.Parameters("@Tek_Datum_Nal").Value)
                Dim wBrNal As Integer = Konv.ObjVoInt(.Parameters("@Broj_nal").Value)

                If wDatNal = txtDatPrevDo.Value Then
                    wPodZaUpl.Sifra_Nal = wSifNal
                    wPodZaUpl.Broj_nal = wBrNal.ToString
                    wPodZaUpl.Datum_Nal = wDatNal
                    wPodZaUpl.VoRed = True
                    Return True
                End If

                ' The loop ends only when Podigni fails for a number, so the first missing number
                ' after the returned one is taken.
                While True
                    wBrNal = wBrNal + 1

                    'proveri dali postoi nalog - ako ne raskaz taka treba da 
                    'bide, dokolku ima raskaz proveri posloven
                    With MBazaNalozi
                        .Odnovo()
                        .Sifra_Nal = wSifNal
                        .Broj_Nal = wBrNal

                        If Not .Podigni(True, PodigniOpcii.Postoecki, wErr) Then
                            Exit While   'go zimame ova
                        End If

                    End With


                End While

                With MBazaNalozi
                    .Odnovo()
                    .Sifra_Nal = wSifNal
                    .Broj_Nal = wBrNal
                    .Datum_Nal = txtDatPrevDo.Value
                    .Sts_kniz = "N"
                    .VleguvaVoRekap = "D"
                    ' A failed save is noted in the hidden TekstPoraki and returns False with
                    ' VoRed still False.
                    If Not .Zacuvaj(wErr) Then
                        With TekstPoraki
                            .Text = .Text + "NE E NAPRAVEN NALOG 1 ZA TIP NALOG " + wSifNal + vbCrLf
                        End With
                        Return False
                    End If

                    wPodZaUpl.Sifra_Nal = wSifNal
                    wPodZaUpl.Broj_nal = wBrNal.ToString
                    wPodZaUpl.Datum_Nal = txtDatPrevDo.Value
                    wPodZaUpl.VoRed = True

                End With
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True


    End Function
    ''' <summary>
    ''' Locks the controls and resolves the payment nalog, aborting if there is none. It then
    ''' collects the distinct carriers and document types in the grid, keeps the fiscal types
    ''' (DaliFisc "D" or "V"), and resolves each carrier's cash nalog. VnesiFin1Dok runs for each
    ''' unmarked row whose carrier is ready and whose type is fiscal, and the counts are reported
    ''' before unlocking and reloading mode N.
    ''' </summary>
    Private Sub VnesiSeZaFin()

        Dim i As Integer
        Dim j As Integer

        Dim ubrredovi As Integer = MojList.BrojNaRedici

        Dim wErr As Greski


        Dim MBazaPrevoznik As New BazaPrevoznik
        Dim MBazaTipDok As New BazaTipDok


        Dim BrVnesUpl As Integer = 0
        Dim BrVnesKasi As Integer = 0
        Dim BrIzmenetiKasi As Integer = 0


        '--- Ovozmoznuvanje kontroli ---
        Call OvozmoziKontroli(False)
        Call DefKontrola(True)
        '----------------------

        Dim ArrPodZaUpl() As PodZaUpl

        Dim wPodZaUpl As New PodZaUpl

        If Not NajdiDok_TekNal(wPodZaUpl) Then
            Call OvozmoziKontroli(True)
            Exit Sub
        End If


        ' Both working arrays start with extra capacity (21 and 11 slots) and grow by 10 whenever
        ' the next index passes the bound.
        Dim ubrprevoz As Integer = 20
        Dim p As Integer
        Dim wPoslPrev As Integer = -1

        ReDim ArrPodZaUpl(ubrprevoz)


        Dim ubrtipd As Integer = 10
        Dim t As Integer
        Dim wPoslDok As Integer = -1
        Dim ArrTipd() As String
        ReDim ArrTipd(ubrtipd)

        Dim wPrev, wSifDok As String


        For i = 1 To ubrredovi
            wPrev = MojList.Pole("sifprev", i).Trim
            'prv go barame vo nizata, ako go imame go zema nazivot od niza

            If wPrev <> "" Then
                Dim wPostoi As Boolean = False
                ' A linear search skips carriers already collected, so each carrier gets one nalog
                ' lookup however many rows it has.
                For p = 0 To wPoslPrev
                    If ArrPodZaUpl(p).Sifra_Prev = wPrev Then
                        wPostoi = True
                        Exit For
                    End If
                Next p
                '-- Ako prevoznikot ne e vo nizata, sporedi go so sh.pl. ako prevoznikot e
                '-- isto taka, ako ne go ima prekopiraj nov kluc --
                If Not wPostoi Then
                    wPoslPrev += 1
                    If wPoslPrev > ubrprevoz Then
                        ubrprevoz += 10
                        ReDim Preserve ArrPodZaUpl(ubrprevoz)
                    End If
                    ArrPodZaUpl(wPoslPrev).Sifra_Prev = wPrev
                    ArrPodZaUpl(wPoslPrev).VoRed = False
                End If
            End If

            wSifDok = MojList.Pole("sifdok", i).Trim
            'prv go barame vo nizata, ako go imame go zema nazivot od niza
            If wSifDok <> "" Then
                Dim wPostoi As Boolean = False
                For t = 0 To wPoslDok
                    If ArrTipd(t) = wSifDok Then
                        wPostoi = True
                        Exit For
                    End If
                Next t
                If Not wPostoi Then
                    wPoslDok += 1
                    If wPoslDok > ubrtipd Then
                        ubrtipd += 10
                        ReDim Preserve ArrTipd(ubrtipd)
                    End If
                    ArrTipd(wPoslDok) = wSifDok
                End If
            End If

        Next i


        ' The arrays are trimmed to their used length. With no carriers, wPoslPrev is -1, the
        ' array becomes empty and the later carrier loops do not run.
        ubrprevoz = wPoslPrev
        ReDim Preserve ArrPodZaUpl(ubrprevoz)

        ubrtipd = wPoslDok
        ReDim Preserve ArrTipd(ubrtipd)


        Dim BrojFiskDok As Integer = -1
        Dim ArrFiskDok() As String
        ReDim ArrFiskDok(ubrtipd)


        ' Types that fail to load, or that are not fiscal, are dropped; only documents of the
        ' remaining types are posted.
        For t = 0 To ubrtipd
            If MBazaTipDok.Podigni(ArrTipd(t), PodigniOpcii.Postoecki, wErr) Then
                If MBazaTipDok.DaliFisc = "D" Or MBazaTipDok.DaliFisc = "V" Then

                    BrojFiskDok += 1
                    ArrFiskDok(BrojFiskDok) = ArrTipd(t)

                End If
            End If
        Next t


        ubrtipd = BrojFiskDok
        ReDim Preserve ArrFiskDok(ubrtipd)


        Dim wValidNal As Boolean


        ' A carrier that is missing or lacks a nalog code or konto gets a message and no nalog
        ' lookup, so its VoRed stays False and its rows are skipped below. Kto and Sifra_OE_Prev
        ' are copied from MBazaPrevoznik regardless.
        For p = 0 To ubrprevoz

            wValidNal = True
            If Not MBazaPrevoznik.Podigni(ArrPodZaUpl(p).Sifra_Prev, PodigniOpcii.Postoecki, wErr) Then
                MessageBox.Show("Ne postoi prevoznik " + ArrPodZaUpl(p).Sifra_Prev)
                wValidNal = False
            End If
            If MBazaPrevoznik.Sifra_Nal = "" Then
                MessageBox.Show("Ne e definiran tipot na nalog blagajna za prevoznik " + ArrPodZaUpl(p).Sifra_Prev)
                wValidNal = False
            End If
            If MBazaPrevoznik.Kto = "" Then
                MessageBox.Show("Ne e definirano kontoto za blagajna za prevoznik " + ArrPodZaUpl(p).Sifra_Prev)
                wValidNal = False
            End If

            ArrPodZaUpl(p).Kto = MBazaPrevoznik.Kto
            ArrPodZaUpl(p).Sifra_OE_Prev = MBazaPrevoznik.Sifra_OE

            If wValidNal Then

                ' An explicit cash nalog number applies to every carrier; otherwise each carrier's
                ' own nalog type is reused or created for txtDatPrevDo. The return value is
                ' ignored, and VoRed carries the result.
                If txtBrNalKas.Text.Trim <> "" Then
                    Call ProvPoDadenBrNal(ArrPodZaUpl(p), _
                            MBazaPrevoznik.Sifra_Nal, txtBrNalKas.Text)

                Else
                    Call NajdiTekNal(ArrPodZaUpl(p), MBazaPrevoznik.Sifra_Nal)

                End If

            End If

        Next p

        Dim wBeseSifPrev As String
        Dim wSegaSifPrev As String
        Dim wDokrId As Integer
        Dim wSifDokUsl As String
        Dim wBrojDokUsl As String
        Dim wPlus As String
        Dim wSifOEUsl As String


        ' Rows still marked "+" are skipped, because their carrier change has not been saved. Rows
        ' with an empty carrier match no entry, since empty carriers were never collected.
        For j = 1 To ubrredovi


            wBeseSifPrev = MojList.Pole("besesifprev", j)
            wSegaSifPrev = MojList.Pole("sifprev", j)
            wDokrId = Konv.TxtVoInt(MojList.Pole("dokrid", j))

            'Plus = -> znak + nema promena za prevoznik
            'Plus = NEMA NISTO -> znak + nema promena za prevoznik
            'Plus = -   nema vrakjanje
            wPlus = MojList.Pole("plus", j)

            wSifOEUsl = Konv.ObjVoStr(MojList.Pole("sifoe", j))
            wSifDokUsl = Konv.ObjVoStr(MojList.Pole("sifdok", j))
            wBrojDokUsl = Konv.ObjVoStr(MojList.Pole("brdok", j))

            For p = 0 To ubrprevoz
                ' The carrier loop stops at the first match even when a nalog is not ready, so a
                ' row is posted at most once.
                If wSegaSifPrev = ArrPodZaUpl(p).Sifra_Prev And Not (wPlus = "+") Then

                    If wPodZaUpl.VoRed AndAlso ArrPodZaUpl(p).VoRed Then

                        For t = 0 To ubrtipd
                            If wSifDokUsl = ArrFiskDok(t) Then
                                Call VnesiFin1Dok(wSifOEUsl, wSifDokUsl, wBrojDokUsl, wPodZaUpl, ArrPodZaUpl(p), BrVnesUpl, BrVnesKasi, BrIzmenetiKasi)
                                Exit For
                            End If
                        Next t

                    End If
                    Exit For
                End If
            Next p

        Next

        MessageBox.Show("Vneseni " + BrVnesUpl.ToString + " uplati za kupuv, " + vbCrLf + _
                BrVnesKasi.ToString + " kasi primi za prevoznici." + vbCrLf + _
                "Izmeneti kasi: " + BrIzmenetiKasi.ToString())

        Call OvozmoziKontroli(True)
        Call Raspredelba("N")


    End Sub


    ''' <summary>
    ''' First loads the document and prints its fiscal receipt, unless the mode is "B" or Pec_Fisc
    ''' shows it was already printed. Then it checks for an existing cash receipt tied to the DokrID
    ''' and prepares a payment (only when none exists) and a cash line (when none exists or it sits
    ''' under another nalog type). These are saved in one transaction, and the counters rise only
    ''' after a commit.
    ''' </summary>
    Private Function VnesiFin1Dok(ByVal wOE As String, ByVal wDok As String, _
        ByVal wBroj As String, ByVal wPodZaUpl As PodZaUpl, _
        ByVal wPodZaPrev As PodZaUpl, ByRef BrUpl As Integer, _
        ByRef BrKasi As Integer, ByRef BrKasiIzm As Integer) As Boolean

        '-- Dokument deklaracii --
        Dim MDokr As New BazaDokr
        Dim MKasStav As New BazaKasStav
        Dim MFinDok As New BazaFinDok
        Dim wErr As Greski

        '-- Transakcija --
        Dim tran As SqlTransaction
        '-- Zacuvana uplata --
        Dim wZacuvanaUpl As Boolean

        '-- Postavki na DOKUMENTOT --
        Try
            MDokr.Sifra_oe = wOE
            MDokr.Sifra_dok = wDok
            MDokr.Broj_dok = wBroj


            ' The three keys are assigned first; the document counts as found only when its state
            ' is DefiniranOdBaza.
            If Not MDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                'IMA GRESKA 
                With TekstPoraki
                    .Text = .Text + "Ne postoi dok." + UnvFormat.OeDokBroj(wOE, wDok, wBroj) + vbCrLf
                End With
                Return False
            End If

            If wVnesiUpl <> "B" Then
                If MDokr.Pec_Fisc > 0 Then
                    MessageBox.Show("Dok. " + UnvFormat.OeDokBroj(wOE, wDok, wBroj) + " e veke ispecaten na fisk.printer")
                Else
                    'printer driver
                    '-- Doaga potrebno, ne i od ovoj objekt da se pecati --
                    Call PecatiFiskalna(wOE, wDok, wBroj)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        '-- Snimanje na uplatata/isplatata --
        Try

            wZacuvanaUpl = False


            Dim wSvesnoPostoi As Boolean = True

            Dim wSifNalKasa As String = ""

            ' wSifNalKasa receives the nalog type of the existing cash line, or stays "" when
            ' there is none.
            Dim wPostoiKasaPrimi As Boolean = PostoiKasaPrimi(MDokr.DokrID, wSifNalKasa)

            If Not wPostoiKasaPrimi Then
                wSvesnoPostoi = SpremiUpl(MFinDok, wPodZaUpl, MDokr)
            End If

            ' Cases: no existing line gives payment plus new cash line. An existing line under the
            ' same nalog type saves nothing and commits an empty transaction. An existing line
            ' under another type is deleted, a new line is saved and BrKasiIzm is counted.
            If wSvesnoPostoi AndAlso wSifNalKasa <> wPodZaPrev.Sifra_Nal Then
                wSvesnoPostoi = SpremiKasa(MKasStav, wPodZaPrev, MDokr)
            End If

            If wSvesnoPostoi Then


                ' The payment save, the old-line deletion and the cash save share this
                ' transaction, so a failed cash save rolls back a payment saved earlier in it.
                tran = modPrv.cn.BeginTransaction 'IFDEF1 SqlClient

                If wPostoiKasaPrimi Then
                    If wSifNalKasa <> wPodZaPrev.Sifra_Nal Then
                        wSvesnoPostoi = BrisiKasStavSoDokrId(MDokr.DokrID, tran)
                    End If
                Else
                    If Not MFinDok.Zacuvaj(wErr, tran) Then
                        MessageBox.Show("Ne e vnesena uplata za " + UnvFormat.OeDokBroj(wOE, wDok, wBroj) + vbCrLf + wErr.Poraka)
                        wSvesnoPostoi = False
                    Else
                        wZacuvanaUpl = True
                    End If
                End If

                If wSvesnoPostoi Then
                    If wSifNalKasa <> wPodZaPrev.Sifra_Nal Then
                        If Not MKasStav.Zacuvaj(wErr, tran) Then
                            MessageBox.Show("Ne e vnesena kasa primi za " + UnvFormat.OeDokBroj(wOE, wDok, wBroj) + vbCrLf + wErr.Poraka)
                            tran.Rollback() 'IFDEF1 SqlClient
                        Else
                            tran.Commit() 'IFDEF1 SqlClient
                            If wZacuvanaUpl Then BrUpl += 1
                            BrKasi += 1
                            If wPostoiKasaPrimi Then BrKasiIzm += 1
                        End If
                    Else
                        tran.Commit() 'IFDEF1 SqlClient
                        If wZacuvanaUpl Then BrUpl += 1
                    End If
                Else
                    ' Reached when the deletion or the payment save failed; nothing in this
                    ' transaction is kept.
                    tran.Rollback() 'IFDEF1 SqlClient
                End If


            Else
                MessageBox.Show("Ne se vneseni fin. dok.za " + UnvFormat.OeDokBroj(wOE, wDok, wBroj))
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' The inner Try ignores a rollback failure, for example when the exception came before
            ' BeginTransaction and tran is still Nothing.
            Try
                tran.Rollback() 'IFDEF1 SqlClient
            Catch : End Try
        End Try

    End Function

    Private Sub PecatiFiskalna(ByVal wOE As String, ByVal wDok As String, ByVal wBroj As String)


        Call IzvFiscGeneralen.FiscSmetka(wOE, wDok, wBroj, False)


    End Sub

    ''' <summary>
    ''' Fills a new financial document in memory without saving it: the next number comes from
    ''' SledenBroj, Brojdok references the source document, the amount is Toc200 and Kurs is 0. It
    ''' always returns True.
    ''' </summary>
    Private Function SpremiUpl(ByRef MojFinDok As BazaFinDok, _
            ByVal wPodZaUpl As PodZaUpl, ByVal MojDokr As BazaDokr) As Boolean

        With MojFinDok
            .Odnovo()

            .ForsNov = True
            .Sifra_OE = MojDokr.Sifra_oe
            .Sifra_Dok = wSifDokUpl
            .Broj_dok = .SledenBroj()
            .Datum_Dok = MojDokr.Datum_dok
            .Brojdok = UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok)
            .Sifra_Nal = wPodZaUpl.Sifra_Nal
            .Broj_Nal = Konv.TxtVoInt(wPodZaUpl.Broj_nal)
            .Kto = wPodZaUpl.Kto
            .Sifra_Kup = MojDokr.Sifra_Kup
            .IznosPoNovo = MojDokr.Toc200
            .Kurs = 0
            .Sifra_pat = MojDokr.Sifra_Pat
            .Sifra_Div = MojDokr.Sifra_Div

        End With

        Return True

    End Function


    ''' <summary>
    ''' Fills a new cash line of kind "P" with amount Toc200 under the carrier's nalog and unit, and
    ''' skips the konto check. DokrId links the line to the source document, which is how
    ''' PostoiKasaPrimi and BrisiKasStavSoDokrId find it later.
    ''' </summary>
    Private Function SpremiKasa(ByRef MojKasStav As BazaKasStav, _
            ByVal wPodZaPrev As PodZaUpl, ByVal MojDokr As BazaDokr) As Boolean

        With MojKasStav
            .Odnovo()
            .ForsNov = True
            .Sifra_Nal = wPodZaPrev.Sifra_Nal
            .P_I = "P"
            .Broj_dok = .SledenBroj()
            .Broj_Nal = Konv.TxtVoInt(wPodZaPrev.Broj_nal)
            .Kto = wPodZaPrev.Kto
            .Iznos = MojDokr.Toc200
            .Datum_Dok = MojDokr.Datum_dok
            .Opis = UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok)
            .Sifra_Oe_Opc = wPodZaPrev.Sifra_OE_Prev
            .Sifra_Div = MojDokr.Sifra_Div
            .DokrId = MojDokr.DokrID
            .ProveriKonto = False
        End With

        Return True

    End Function


    ''' <summary>
    ''' Only the first returned row is read: it gives True and its trimmed Sifra_Nal; no row gives
    ''' False and "". The reader is closed before returning.
    ''' </summary>
    Private Function PostoiKasaPrimi(ByVal wDokrID As Integer, ByRef Sifra_Nal As String) As Boolean

        Dim MyDataReader As SqlDataReader
        Dim MojCommand As New SqlClient.SqlCommand

        PostoiKasaPrimi = True

        With MojCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PodigniKasStavSoDokrID"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@DokrID", wDokrID))

            MyDataReader = .ExecuteReader()
        End With
        Sifra_Nal = ""
        If MyDataReader.Read() Then

            Sifra_Nal = Konv.ObjVoStr(MyDataReader.Item("Sifra_Nal")).Trim

            PostoiKasaPrimi = True
        Else
            PostoiKasaPrimi = False
        End If

        MyDataReader.Close()
    End Function

    ''' <summary>
    ''' Runs the deletion inside the caller's transaction; an exception shows a message and returns
    ''' False, which makes VnesiFin1Dok roll back.
    ''' </summary>
    Private Function BrisiKasStavSoDokrId(ByVal wDokrId As Integer, ByVal MojaTrans As SqlTransaction) As Boolean

        BrisiKasStavSoDokrId = False

        Try
            Dim MojCommand As New SqlClient.SqlCommand

            With MojCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiKasStav_DokrID"
                .Connection = cn
                .Transaction = MojaTrans

                .Parameters.Clear()
                'DokrID proc
                .Parameters.Add(New SqlParameter("@DokrID", wDokrId))

                .ExecuteNonQuery()
                BrisiKasStavSoDokrId = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Function

    Private Sub cmdFiskIUpl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFiskIUpl.Click

        VnesiSeZaFin()

    End Sub


    Private Sub cmdBezUplSoPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBezUplSoPrev.Click

        Call Raspredelba("U")

    End Sub


#End Region


#Region "Pecatenje artikli po prevoznik"

    ''' <summary>
    ''' Runs the article report with the date range as strings, the commercial, the carrier filter
    ''' and the delivery value; only the wDaliDetAmbal argument depends on AmbalPoDok.
    ''' </summary>
    Private Sub cmdPecArtZaPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecArtZaPrev.Click

        Dim wDaliDetAmbal As DaNe = DaNe.Ne
        If AmbalPoDok = "D" Then
            wDaliDetAmbal = DaNe.Da
        End If

        Dim wIsp As String = txtIsporaka.Text

        '1. Prilagodi mesto "E" za parametar da raboti i za ExpAplic
        '2. Za site drugi opcii vo meni (tekovna, zbirna, marker) koristi true za obbrisi tmp. po pregl.

        Call IzvMater.AAnalMatDok( _
                "E", "", "", "", _
                "", "", "", "", "", txtDatumPrev.Value.ToString, txtDatPrevDo.Value.ToString, _
                 "", "", "", VlezIzlez.Izlez, DaNe.Da, DaNe.Da, "1", _
                "", "", "", "", "", "", MaterUsl.Site, _
                "", "", DaNe.Ne, "", DaNe.Ne, txtSifKomerc.Text, _
                DaNe.Da, KakovReport.PoArtikl, "", DaNe.Ne, "", "", "", "", "", "", "", DaNe.Ne, DaNe.Ne, _
                "", "", "", "", DaNe.Ne, "", txtSifraPrevFilter.Text, _
                GrupirajPo.PoNisto, _
                DaNe.Ne, DaNe.Ne, DaNe.Ne, 0, 0, 0, 0, 0, 0, 0, DaNe.Da, _
                "", "", "", "", "", "", "", "", "", _
                wDaliDetAmbal, "", "", "", "", DaNe.Nisto, "", _
                Sostojba.Site, DaNe.Ne, DaNe.Ne, "", "", wIsp, "", _
                DaNe.Ne _
                )


    End Sub
#End Region


#Region "Pecatenje Transportni Nalog"

    ''' <summary>
    ''' Prints a transport nalog for every grid row whose carrier code converts to a positive
    ''' integer, one call per row.
    ''' </summary>
    Private Sub cmdPecTranspNal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecTranspNal.Click

        Dim i As Integer


        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()


        For i = 1 To MojList.BrojNaRedici
            If Konv.TxtVoInt(MojList.Pole("sifprev", i)) > 0 Then
                Call PecTransp(MojList.Pole("sifoe", i), MojList.Pole("sifdok", i), _
                         MojList.Pole("brdok", i))
            End If
        Next

        PorakaCekajTemp.Brisi()

    End Sub
    Private Sub PecTransp(ByVal wSifoe As String, ByVal wSifdok As String, _
            ByVal wBrdok As String)

        Call IzvMater.TranspNalog("P", wSifoe, wSifdok, wBrdok, "", TipObrazec.TranspNal_Izlez, _
                    False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "D", DaNe.Ne, DaNe.Da)

    End Sub

#End Region


#Region "Pecatenje matpresm dokument"

    ''' <summary>
    ''' Prints only the current row, and only when its unit, type and number all convert to positive
    ''' integers; the copy count comes from txtKopiiFra.
    ''' </summary>
    Private Sub cmdPecMatDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecMatDok.Click

        Dim wRed As Integer
        wRed = MojList.TekovnaRedica

        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()

        If Konv.TxtVoInt(MojList.Pole("sifoe", wRed)) > 0 AndAlso _
                Konv.TxtVoInt(MojList.Pole("sifdok", wRed)) > 0 AndAlso _
                Konv.TxtVoInt(MojList.Pole("brdok", wRed)) > 0 Then
            Call PecMatDok(MojList.Pole("sifoe", wRed), _
                MojList.Pole("sifdok", wRed), MojList.Pole("brdok", wRed), _
                Konv.TxtVoInt(txtKopiiFra.Text))

        End If

        PorakaCekajTemp.Brisi()


    End Sub

    ''' <summary>
    ''' Same check as the single-row print, applied to every grid row with the same copy count.
    ''' </summary>
    Private Sub cmdPecSiteMatDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecSiteMatDok.Click

        Dim i As Integer

        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()

        For i = 1 To MojList.BrojNaRedici
            If Konv.TxtVoInt(MojList.Pole("sifoe", i)) > 0 AndAlso _
                    Konv.TxtVoInt(MojList.Pole("sifdok", i)) > 0 AndAlso _
                    Konv.TxtVoInt(MojList.Pole("brdok", i)) > 0 Then
                Call PecMatDok(MojList.Pole("sifoe", i), _
                    MojList.Pole("sifdok", i), MojList.Pole("brdok", i), _
                    Konv.TxtVoInt(txtKopiiFra.Text))

            End If
        Next

        PorakaCekajTemp.Brisi()


    End Sub


    Private Sub PecMatDok(ByVal wOE As String, ByVal wDok As String, _
            ByVal wBroj As String, ByVal wBrojNaKopii As Integer)

        Call IzvMater.FakturaKalkulacija("P", wOE, wDok, wBroj, "", _
            TipObrazec.Faktura, False, DaNe.Ne, wBrojNaKopii, _
            KojaCena.Osnovna, KojaCena.Osnovna, "D", DaNe.Ne, DaNe.Da, DaNe.Ne)

    End Sub

#End Region


#Region "Pecatenje zbirna tovarna lista po prevoznik"

    ''' <summary>
    ''' Sends the comma-separated type list from FormListaDok together with the dates, commercial,
    ''' carrier filter, unit and group of units.
    ''' </summary>
    Private Sub cmdZbTovList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZbTovList.Click

        Dim wListaDok As String
        Call FormListaDok(wListaDok)

        Call IzvMater.TovarenListZb("E", _
                txtDatumPrev.Value.ToString, txtDatPrevDo.Value.ToString, _
                txtSifKomerc.Text, txtSifraPrevFilter.Text, _
                txtSifOe.Text.Trim, txtSifGrOe.Text.Trim, wListaDok)

    End Sub

#End Region



#Region "Rabota so gruppi od tip dokumenti"

    ''' <summary>
    ''' Loads the entries of the group in txtGrDok. It then re-creates acTipd without Preserve with
    ''' UBound+2 slots, so earlier contents are lost, and appends only the entries whose Dok_Ili_Nar
    ''' is "D". If the group cannot be read, the array is left unchanged. Example: 3 entries, 2
    ''' flagged "D", give 4 slots, 2 filled, wKolkuTipd 1.
    ''' </summary>
    Private Sub DodajTipDokOdGrupa(ByRef acTipd() As String, ByRef wKolkuTipd As Integer)

        Dim i As Integer
        Dim sGrupaTipDok As String
        Dim GrDok() As BazaTenokGrDok.GrDokStru

        Dim ubrtipd As Integer

        sGrupaTipDok = txtGrDok.Text.Trim.ToUpper

        ReDim GrDok(-1)
        If Not BazaTenokGrDok.DajSGrDok(sGrupaTipDok, GrDok) Then
            Exit Sub
        End If

        If GrDok Is Nothing Then
            Exit Sub
        End If

        ubrtipd = UBound(GrDok)
        ReDim acTipd(ubrtipd + 1)


        For i = 0 To ubrtipd
            If GrDok(i).Dok_Ili_Nar = "D" Then
                Call DodajTipd(GrDok(i).Sifra_DokNar.ToString, acTipd, wKolkuTipd)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Joins the types with commas and no spaces, skipping empty ones: "10","","30","" gives
    ''' "10,30". Group mode joins the expanded types up to wPoslTipd.
    ''' </summary>
    Private Sub FormListaDok(ByRef wListaDok As String)


        Dim wIndex As Integer


        Dim ArrTipd() As String = {"", "", "", ""}


        Dim wPoslTipd As Integer = -1

        Dim Tip2, Tip3, Tip4 As String

        If MarkPrevDokPoGrp.Trim = "D" Then
            DodajTipDokOdGrupa(ArrTipd, wPoslTipd)

            wListaDok = ""
            For wIndex = 0 To wPoslTipd
                If wListaDok <> "" Then wListaDok += ","
                wListaDok += ArrTipd(wIndex)
            Next
        Else
            wListaDok = txtSifDok.Text.Trim

            Tip2 = txtSifDok2.Text.Trim
            Tip3 = txtSifDok3.Text.Trim
            Tip4 = txtSifDok4.Text.Trim

            If Tip2 <> "" Then
                If wListaDok <> "" Then
                    wListaDok += ","
                End If
                wListaDok += (Tip2)
            End If
            If Tip3 <> "" Then
                If wListaDok <> "" Then
                    wListaDok += ","
                End If
                wListaDok += (Tip3)
            End If
            If Tip4 <> "" Then
                If wListaDok <> "" Then
                    wListaDok += ","
                End If
                wListaDok += Tip4
            End If

        End If

    End Sub

#End Region


    ''' <summary>
    ''' Target nalog for the payment or for one carrier's cash lines. Broj_nal is kept as text and
    ''' converted with Konv.TxtVoInt when saving, and VoRed is True only once a nalog has been found
    ''' or created.
    ''' </summary>
    Private Structure PodZaUpl
        Dim Sifra_Nal As String
        Dim Broj_nal As String
        Dim Datum_Nal As DateTime
        Dim Kto As String
        Dim Sifra_Prev As String
        Dim Sifra_OE_Prev As String 'OE na potsmetkot so sto se vrakjaat za istata opc. vo drugo pole
        Dim VoRed As Boolean


    End Structure

End Class
