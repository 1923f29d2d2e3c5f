' Lists the documents returned by the stored procedure sp_Pregl_Dokr_Prev in the MojList grid,
' filtered by org unit or group, up to four document types, a date range and an optional Patnici
' code, and then acts on the rows the user marks with "+". Raspredelba is the single path for
' loading the grid: it blocks re-entry, shows a wait message and calls ZemiFakturi, which fills
' each row in the fixed 16-column order built in NacrtajEkran. Later loops read those columns back
' by name. Marking a row recomputes the weight and volume totals through PresmZbirovi. cmdFiskIUpl
' runs VnesiSeZaFin, which first resolves the Sifra_Nal, Broj_nal and Kto held in PodZaUpl, then
' passes each marked row of a qualifying type to Pec1Fisk to print and optionally book entries in
' one transaction. cmdSiteMarkirani runs VnesiKasa, which writes the amount typed in the opis
' column back to each marked document; both actions end by reloading with Raspredelba("S").
Imports System.Data.SqlClient

Public Class ObrZbMarkPrevRalmelia
    Inherits ObrOpst

    ''' <summary>
    ''' Read once when the form is created; Pec1Fisk only goes on to create the BazaFinDok and
    ''' BazaKasStav entries after printing when this equals "D".
    ''' </summary>
    Dim wVnesiUpl As String = TekParam.ZemiStr("VnesiUplPriTovListi")
    Dim wMarkPrevZaGrOe As String = TekParam.ZemiStr("MarkPrevZaGrOe").Trim
    ''' <summary>
    ''' Document type code used in two places: NajdiDok_TekNal loads it to get Sifra_Nal and KoeKto,
    ''' and SpremiUpl writes it as Sifra_Dok of every new BazaFinDok.
    ''' </summary>
    Private wSifDokUpl As String = "390"
    ''' <summary>
    ''' Set True when a text box inside pnlStavki receives focus and False when a box or button in
    ''' grboxOsn does; MozePreviewNavig returns its negation.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Shared by the TugaSifra boxes built in the constructor; NacrtajEkran sets its
    ''' ContainerControl before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Both wait messages stay Nothing until DrugoLoad creates them, so Raspredelba, which calls
    ''' PorakaCekajPredl.Javi, must not run before the form has loaded.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor

    Private lblSifOe As New Label
    Private lblSifGrOe As New Label
    Private lblSifDok As New Label
    Private lblSifDok2 As New Label
    Private lblSifDok3 As New Label
    Private lblSifDok4 As New Label
    Private lblDatumPrev As New Label
    Private lblSifraPrevStavi As New Label
    Private lblSifraPrevFilter As New Label
    Private lblMarkirani As New Label
    Private lblMarkiraniOpis As New Label
    Dim lblIzberi As New Label

    Private lblImeOe As New Label
    Private lblImeGrOe As New Label
    Private lblImeDok As New Label
    Private lblImeDok2 As New Label
    Private lblImeDok3 As New Label
    Private lblImeDok4 As New Label
    Private lblImePrevStavi As New Label
    Private lblImePrevFilter As New Label
    ''' <summary>
    ''' These controls are declared without New and are created in the constructor, before
    ''' InitializeComponent and before NacrtajEkran places them.
    ''' </summary>
    Private lblSifKomerc As Label
    Private lblImeKomerc As Label

    Private lblTezOp As Label
    Private lblVolOp As Label
    Private lblTezina As Label
    Private lblVolumen As Label

    Private lblRaspr As Label
    Private lblLista As Label
    Private lblBrNal As Label

    Private grboxOsn As GroupBox
    Private grboxEkst As GroupBox

    Private txtImePrev As New OpstTextBox
    Private txtSifPrevStar As New OpstTextBox
    Private txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtAdresa As New OpstTextBox
    Private txtPatnik As New OpstTextBox
    Private txtOe As New OpstTextBox
    Private txtDok As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtDokrID As New OpstTextBox
    Private txtTezina As New OpstTextBox
    Private txtVolumen As New OpstTextBox
    Private txtOpis As New OpstTextBox

    ''' <summary>
    ''' Format string passed to VkTezina.ToString in ZemiFakturi and to txtIznos.PostaviFormat.
    ''' </summary>
    Dim bIznosFormat As String

    Dim pnlStavki As New Panel

    Dim bPoslKopce As String = "S"

    Private WithEvents txtSifDok4 As TugaSifra
    Private WithEvents txtBrNalKas As NumTextBox
    Private WithEvents cmdSiteMarkirani As Button
    Private WithEvents txtSifOe As TugaSifra
    Private WithEvents txtBrNalUpl As NumTextBox
    Private WithEvents cmdPecArtZaPrev As Button
    Private WithEvents txtSifPrev As TugaSifra
    Private WithEvents cmdBezUplSoPrev As Button
    Private WithEvents cmdFiskIUpl As Button
    Private WithEvents cmdListaSite As Button
    Private WithEvents cmdListaMarkirani As Button
    Private WithEvents cmdRaspr As Button
    Private WithEvents txtSifGrOe As TugaSifra
    Private WithEvents txtSifDok2 As TugaSifra
    Private WithEvents cmdLista As Button
    Private WithEvents txtPlus As OpstTextBox
    Private WithEvents txtSifDok3 As TugaSifra
    Private WithEvents MojList As NasLstEd
    Private WithEvents txtSifraPrevFilter As TugaSifra
    Private WithEvents cmdSiteIsprat As Button
    Private WithEvents txtSifKomerc As TugaSifra
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtDatPrevDo As DatumTextBox
    Private WithEvents txtSifraPrevStavi As TugaSifra
    Private WithEvents txtDatumPrev As DatumTextBox
    Private WithEvents txtIznos As NumTextBox

    ''' <summary>
    ''' Filled by NajdiDok_TekNal and NajdiTekNal and read by SpremiUpl and SpremiKasa; Broj_nal is
    ''' kept as text and converted back with Konv.TxtVoInt when it is written to the database
    ''' objects.
    ''' </summary>
    Private Structure PodZaUpl
        Dim Sifra_Nal As String
        Dim Broj_nal As String
        Dim Datum_Nal As DateTime
        Dim Kto As String
        Dim Sifra_Prev As String
        Dim Sifra_OE_Prev As String
        Dim VoRed As Boolean
    End Structure

    ''' <summary>
    ''' Every field control is built here before InitializeComponent, so the layout helpers in
    ''' NacrtajEkran always receive existing instances; each TugaSifra gets its paired label and the
    ''' shared GreskaProv.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtSifraPrevStavi = New TugaSifra("Prevoznik", 6, lblImePrevStavi, GreskaProv)
        txtSifraPrevFilter = New TugaSifra("Prevoznik", 6, lblImePrevFilter, GreskaProv)

        txtSifOe = New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
        txtSifGrOe = New TugaSifra("GrOrg", 6, lblImeGrOe, GreskaProv)

        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
        txtSifDok2 = New TugaSifra("TipDok", 3, lblImeDok2, GreskaProv)
        txtSifDok3 = New TugaSifra("TipDok", 3, lblImeDok3, GreskaProv)
        txtSifDok4 = New TugaSifra("TipDok", 3, lblImeDok4, GreskaProv)

        txtDatumPrev = New DatumTextBox
        txtDatPrevDo = New DatumTextBox

        lblSifKomerc = New Label
        lblImeKomerc = New Label
        ' Uses a different TugaSifra overload from the others, with no length argument and Nothing
        ' in place of the error provider.
        txtSifKomerc = New TugaSifra("Patnici", lblImeKomerc, Nothing, True)

        lblTezOp = New Label
        lblVolOp = New Label
        lblTezina = New Label
        lblVolumen = New Label

        lblRaspr = New Label
        lblLista = New Label

        cmdRaspr = New Button
        cmdSiteIsprat = New Button
        cmdSiteMarkirani = New Button
        cmdLista = New Button

        cmdListaSite = New Button
        cmdListaMarkirani = New Button

        cmdFiskIUpl = New Button
        cmdBezUplSoPrev = New Button
        cmdPecArtZaPrev = New Button

        lblBrNal = New Label
        txtBrNalUpl = New NumTextBox
        txtBrNalKas = New NumTextBox

        grboxOsn = New GroupBox
        grboxEkst = New GroupBox

        txtPlus = New OpstTextBox
        ' Unlike the other lookups, this one is paired with the txtImePrev text box instead of a
        ' label and gets no error provider.
        txtSifPrev = New TugaSifra("Prevoznik", 6, txtImePrev, Nothing)
        txtIznos = New NumTextBox

        InitializeComponent()
    End Sub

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
    ''' Builds the filter group (grboxOsn) first and then the grid panel. DodajHandleri runs only
    ''' after both are populated because it hooks only the controls it finds in them at that moment.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 680)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 10)
        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGrOe, txtSifGrOe, lblImeGrOe, 15)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 9)
        DodPoleDesnoOpis("prazen", 3, lblSifDok2, txtSifDok2, lblImeDok2, 9)
        ' The third and fourth type boxes and their labels are placed on the row of lblSifDok by
        ' offset; the lines below then repositions them.
        DodPoleDesnoBezLbl(3, txtSifDok3, lblSifDok, 20)
        DodPoleDesnoBezLbl(12, lblImeDok3, lblSifDok, 25)
        DodPoleDesnoBezLbl(3, txtSifDok4, lblSifDok, 30)
        DodPoleDesnoBezLbl(12, lblImeDok4, lblSifDok, 35)

        DodPoleOpis("p-komerc", 3, lblSifKomerc, txtSifKomerc, lblImeKomerc, 15)

        DodPoleDesno("tezina", 7, lblTezOp, lblTezina)
        DodPoleDesno("p-volumen", 7, lblVolOp, lblVolumen)
        '-----------------------------------------------------
        Me.lblVolOp.Left += 220
        Me.lblVolOp.Width -= 50
        Me.lblVolumen.Left += 170
        Me.lblVolumen.BackColor = Color.Beige
        Me.lblTezina.BackColor = Color.Beige
        Me.lblTezOp.TextAlign = ContentAlignment.MiddleRight

        ' Shrinking the empty label lets txtSifDok2 line up under txtSifGrOe.
        Me.lblSifDok2.Width = 1 'promena
        Me.txtSifDok2.Left = Me.lblSifGrOe.Left
        Me.lblImeDok2.Left = Me.txtSifDok2.Left + Me.txtSifDok2.Width + 5

        'dodadeno za raspored na sifDok
        Me.txtSifDok3.Location = New Point(Me.txtSifGrOe.Location.X, Me.txtSifDok3.Location.Y)
        Me.txtSifDok3.BringToFront()
        Me.lblImeDok3.Left = Me.txtSifDok3.Left + Me.txtSifDok3.Width + 5
        Me.txtSifDok4.Left = Me.txtSifDok3.Left + Me.txtSifDok3.Width + 5 + Me.lblImeDok3.Width
        Me.lblImeDok4.Left = Me.txtSifDok4.Left + Me.txtSifDok4.Width + 5
        'end

        lblImeDok.AutoSize = False 'promena
        lblImeDok2.AutoSize = False

        lblImeDok3.AutoSize = False
        lblImeDok4.AutoSize = False

        DodPole("datum", 8, lblDatumPrev, txtDatumPrev)
        ' txtDatPrevDo has no label of its own, so the "p-od_do" resource text is appended to
        ' lblDatumPrev to cover both dates.
        DodPoleDesnoBezLbl(8, txtDatPrevDo, lblDatumPrev, 23)
        lblDatumPrev.Text = lblDatumPrev.Text.Trim & " " & resTek.GetStrRob("p-od_do")

        ' Three action buttons share one row, placed to the right of lblRaspr at offsets 30 and
        ' 46.
        DodPole("prazen", 15, lblRaspr, cmdSiteIsprat)
        cmdSiteIsprat.Text = resTek.GetStrRob("site-ispratnici")      'na novo

        DodPoleDesnoBezLbl(15, cmdFiskIUpl, lblRaspr, 30)
        cmdFiskIUpl.Text = resTek.GetStrRob("p-fisc")

        DodPoleDesnoBezLbl(15, cmdSiteMarkirani, lblRaspr, 46)
        cmdSiteMarkirani.Text = resTek.GetStrRob("vn-kasa")

        ZavrsiGroup(724)   ' ovaa vrednost ima GloCtrlWidth

        NovBezGroup()

        Dim fontTek As New Drawing.Font(TekProm.fontTek, 10)
        Dim fontNum As New Drawing.Font(TekProm.fontTekNum, 10)  ' beshe 9
        Dim fontNumBold As New Drawing.Font(TekProm.fontTekNum, 10)  '10 beshe
        Dim fontNumM As New Drawing.Font(TekProm.fontTekNum, 9)

        ' The panel sits below the filter group; DrugoLoad widens it and the grid to 1000 on
        ' screens wider than 1023 pixels.
        pnlStavki.Location = New Point(5, 180)

        txtSifPrev.Font = fontNum
        txtOeDokBroj.Font = fontNum
        txtDatum.Font = fontNum
        txtPlus.Font = fontNum
        txtIznos.Font = fontNum

        pnlStavki.Size = New Drawing.Size(830, 280)

        ' The column order defined here fixes the MojRed indexes used in ZemiFakturi: plus=0,
        ' oedokbroj=1, and so on up to opis=15. The zero-width columns carry keys and per-row
        ' values that later loops read back through Pole by name.
        MojList = New NasLstEd("MojListZbPrev", 1, 5, 825, 260, Nothing, True, fontNumBold, fontTek)
        With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = True

            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Holds " " or "+"; the "+" rows are the only ones PresmZbirovi, VnesiSeZaFin and
            ' VnesiKasa act on.
            .DodajKolona("plus", "", txtPlus, 18, False, Nothing)
            .DodajKolona("oedokbroj", resTek.GetStrRob("p-faktura"), txtOeDokBroj, 90, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 90, True, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 75, True, Nothing)

            .DodajKolona("sifkup", "", txtSifKup, 0, True, Nothing)
            .DodajKolona("sifobj", "", txtSifObj, 0, True, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 160, True, Nothing)
            .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True, Nothing)
            .DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True, Nothing)
            .DodajKolona("sifoe", "", txtOe, 0, True, Nothing)
            .DodajKolona("sifdok", "", txtDok, 0, True, Nothing)
            .DodajKolona("brdok", "", txtBroj, 0, True, Nothing)
            .DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
            .DodajKolona("tezina", "", txtTezina, 0, True, Nothing)
            .DodajKolona("volumen", "", txtVolumen, 0, True, Nothing)
            ' The user types an amount here; VnesiKasa converts it with Konv.ObjVoDec and ignores
            ' rows where the result is not above zero.
            .DodajKolona("opis", resTek.GetStrRob("p-kasa"), txtOpis, 90, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the grid's row callback and resets the row color to 0.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With

        ' The editor boxes are put on pnlStavki so that DodajHandleri finds them there. txtSifKup,
        ' txtSifObj and txtPatnik are not in this list, so entering them does not change
        ' bGridAktiven.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtOeDokBroj, txtDatum, txtDatum.DatumBox _
        , txtIznos, txtImeKup _
               , txtImeGrad, txtOe, txtDok _
                , txtBroj, txtDokrID, txtTezina, txtVolumen, txtOpis})

        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()        'ja dodava sekcija za pechatenje

        DodajHandleri()

        MojList.Pocni()

        ' A single character is enough for the "+" / " " marker that the loops compare against.
        txtPlus.MaxLength = 1

    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran. It sets the first focus, creates both wait messages used by
    ''' Raspredelba and widens the form to fit the screen.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifOe
        Me.lblImeOe.SendToBack()

        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor

        Dim wSirByRes As Integer
        wSirByRes = Screen.PrimaryScreen.WorkingArea.Width

        ' For a working area 1280 wide, the panel and grid become 1000 wide and the form grows by
        ' 570; at 800 wide, only the form grows by 380 and the grid keeps its 825 width.
        If wSirByRes > 1023 Then
            pnlStavki.Width = 1000
            MojList.Width = 1000
            Me.Width += 570
        Else
            Me.Width += 380
        End If

        ' TekstPoraki is hidden, although Pec1Fisk still appends text to it when a document is not
        ' found.
        TekstPoraki.Visible = False

    End Sub

    Private Sub DefKontrola(ByVal wGore As Boolean)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        'Оваа вредност се зема при нацртајЕкран, но поради главно мени ќе се земе ова во обзир
        Return 620
    End Function

    ''' <summary>
    ''' Hooks Pole_Enter on the filter group and Pole_Enter1 on the grid editors; the two handlers
    ''' keep bGridAktiven in step with where focus is.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        Dim MojaKont As Control
        For Each MojaKont In pnlStavki.Controls
            If TypeOf MojaKont Is OpstTextBox Then
                AddHandler MojaKont.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the direct children of the given container are checked; controls inside nested
    ''' containers are not walked.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim MojaKont As Control
        For Each MojaKont In MojBlok.Controls
            If TypeOf MojaKont Is OpstTextBox OrElse TypeOf MojaKont Is DatumTextBox _
            OrElse TypeOf MojaKont Is Button Then
                AddHandler MojaKont.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False whenever focus last entered one of the grid's editor boxes.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
    End Sub

    Private Sub PrikSumi(ByVal SoVkupno As Boolean)

    End Sub

    Private Sub PostaviNumParam()

        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)

    End Sub

    ''' <summary>
    ''' Resets the color to 0 on every row change and always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim wBoja As Integer = 0

        MojList.PostaviBoja(wBoja)
        Return True
    End Function

    Private Function ProveriTipDok() As Boolean
        If Not Proveri1TipDok(txtSifDok.Text) Then Return False
        If Not Proveri1TipDok(txtSifDok2.Text) Then Return False
        Return True
    End Function

    Private Function Proveri1TipDok(ByVal Sifra_Dok As String) As Boolean
        Return True
    End Function

    Private Sub ZemiFakturi(ByVal wKoiMark As String)
        Dim wCmd As New SqlCommand, MyReader As SqlDataReader
        Dim cmdCtlSp As String = "sp_Pregl_Dokr_Prev"
        Dim wPrikStavki As String = "N"

        Dim MojRed As String()
        Dim Sifra_OE As String, Sifra_Dok As String
        Dim Broj_Dok As String, OeDokBroj As String
        Dim Datum_Dok As DateTime
        Dim VkTezina As Decimal
        Dim DokrId As Integer
        Dim Sifra_Kup As String
        Dim Sifra_Obj As String
        Dim ImeKup As String, ImeObj As String
        Dim ImeGrad As String
        Dim Sifra_Pat As String
        Dim Adresa As String
        Dim wSifraPrev As String
        Dim wNazivPrev As String
        ' Starting at -1 makes the first DodajTipd call write to index 0.
        Dim wKoliku As Integer = -1

        ' At least one of the org unit or the group must be filled; either one alone is enough.
        If txtSifOe.Text = "" Then
            If txtSifGrOe.Text = "" Then
                Msg.Por("VnOrgEd")
                Return
            End If
        End If
        If Not ProveriTipDok() Then Exit Sub

        ' DodajTipd compacts the four boxes. With txtSifDok empty, txtSifDok2 "12" and txtSifDok4
        ' "30", the array becomes {"12","30","",""}, so ArrTipDok(0) is empty only when all four
        ' boxes are empty.
        Dim ArrTipDok() As String = {"", "", "", ""}
        DodajTipd(txtSifDok.Text, ArrTipDok, wKoliku)
        DodajTipd(txtSifDok2.Text, ArrTipDok, wKoliku)
        DodajTipd(txtSifDok3.Text, ArrTipDok, wKoliku)
        DodajTipd(txtSifDok4.Text, ArrTipDok, wKoliku)

        If ArrTipDok(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        lblTezina.Text = ""
        lblVolumen.Text = ""

        Dim wSegaTez As Decimal = 0.0, wSegaVolumen As Decimal = 0.0


        Try
            With wCmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = cmdCtlSp

                ' Optional filters are added as parameters only when their box is filled.
                If txtSifOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text))
                End If
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@KoiOe", txtSifGrOe.Text))
                End If

                ' A slot whose code does not convert to a positive integer is sent as DBNull, so
                ' unused slots are always present but null.
                If Konv.TxtVoInt(ArrTipDok(0)) <= 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt(ArrTipDok(0))))
                End If
                If Konv.TxtVoInt(ArrTipDok(1)) <= 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok2", Konv.TxtVoInt(ArrTipDok(1))))
                End If
                If Konv.TxtVoInt(ArrTipDok(2)) <= 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok3", Konv.TxtVoInt(ArrTipDok(2))))
                End If
                If Konv.TxtVoInt(ArrTipDok(3)) <= 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok4", Konv.TxtVoInt(ArrTipDok(3))))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatPrevDo.Value))

                ' @Podred, @NePecFisc and @BezStornirani are sent with the fixed value "D" on
                ' every load.
                .Parameters.Add(New SqlParameter("@Podred", "D"))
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

                If txtSifKomerc.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifKomerc.Text))
                End If

                .Parameters.Add(New SqlParameter("@NePecFisc", "D"))

                .Parameters.Add(New SqlParameter("@BezStornirani", "D"))

                MyReader = .ExecuteReader

            End With
            ' The grid is cleared only after the reader has opened, so a failed query leaves the
            ' previous rows in place.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            While MyReader.Read

                ' Toc200 fills the visible amount column, while Tezina and Volumen go to hidden
                ' columns that PresmZbirovi sums later.
                VkTezina = Konv.ObjVoDec(MyReader.Item("Toc200"))
                Datum_Dok = Konv.ObjVoDate(MyReader.Item("Datum_Dok"))
                Sifra_OE = Konv.ObjVoStr(MyReader.Item("Sifra_oe"))
                Sifra_Dok = Konv.ObjVoStr(MyReader.Item("Sifra_Dok"))
                Broj_Dok = Konv.ObjVoStr(MyReader.Item("Broj_Dok"))
                OeDokBroj = UnvFormat.OeDokBroj(Sifra_OE, Sifra_Dok, Broj_Dok)
                DokrId = Konv.ObjVoInt(MyReader.Item("DokrId"))

                Sifra_Kup = Konv.ObjVoStr(MyReader.Item("Sifra_Kup"))
                Sifra_Obj = Konv.ObjVoStr(MyReader.Item("Sifra_Obj"))

                ImeKup = Konv.ObjVoStr(MyReader.Item("ImeKup"))
                ImeObj = Konv.ObjVoStr(MyReader.Item("ImeObj"))
                ' Joins the two names with one space; when ImeObj is empty, the outer Trim removes
                ' the trailing space.
                ImeKup = (ImeKup.Trim & " " & ImeObj).Trim

                ImeGrad = Konv.ObjVoStr(MyReader.Item("ImeGrad"))
                Sifra_Pat = Konv.ObjVoStr(MyReader.Item("Sifra_Pat"))
                Adresa = Konv.ObjVoStr(MyReader.Item("Adresa"))
                ' The city and Ime_1K are joined with one space and not trimmed.
                ImeGrad = ImeGrad & " " & Konv.ObjVoStr(MyReader.Item("Ime_1K"))
                wSifraPrev = Konv.ObjVoStr(MyReader.Item("Sifra_Prev"))
                wNazivPrev = Konv.ObjVoStr(MyReader.Item("ImePrev"))

                Dim wTezinaTekN As Decimal = Konv.ObjVoDec(MyReader.Item("Tezina"))
                Dim wVolumenTekN As Decimal = Konv.ObjVoDec(MyReader.Item("Volumen"))
                Dim wSilaKoef As String = Konv.ObjVoStr(MyReader.Item("Spec_Forma_Pec"))

                ' A leading "P" is removed only when the value is longer than one character: "P5"
                ' becomes "5", while "P" alone stays "P".
                If wSilaKoef.Length > 1 Then
                    If wSilaKoef.StartsWith("P") Then
                        wSilaKoef = wSilaKoef.Substring(1)
                    End If
                End If

                If wKoiMark = "D" Then
                    wSegaTez += wTezinaTekN
                    wSegaVolumen += wVolumenTekN
                End If

                ' Sixteen slots, one per grid column in NacrtajEkran order; slot 0 starts every
                ' row unmarked with " ".
                ReDim MojRed(15)
                MojRed(0) = " "
                MojRed(1) = OeDokBroj
                MojRed(2) = Format(Datum_Dok, "dd/MM/yyyy").ToString
                MojRed(3) = VkTezina.ToString(bIznosFormat)
                MojRed(4) = Sifra_Kup
                MojRed(5) = Sifra_Obj
                MojRed(6) = ImeKup
                MojRed(7) = ImeGrad
                MojRed(8) = Sifra_Pat
                MojRed(9) = Sifra_OE
                MojRed(10) = Sifra_Dok
                MojRed(11) = Broj_Dok

                MojRed(12) = DokrId.ToString
                MojRed(13) = wTezinaTekN.ToString
                MojRed(14) = wVolumenTekN.ToString
                MojRed(15) = wSilaKoef.ToString

                MojList.DodajRedica(MojRed)

            End While
            MyReader.Close()

            ' A trailing empty row is added after the data, as in the initial layout.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

            ' For weights 1200 and 850 the label shows 2050 / 1000 = 2.05; the volume is rounded
            ' to three decimals without scaling.
            If wKoiMark = "D" Then
                Me.lblTezina.Text = Math.Round((wSegaTez / 1000), 3).ToString
                Me.lblVolumen.Text = Math.Round(wSegaVolumen, 3).ToString
            End If

        Catch ex As Exception
            ' MyReader is still Nothing if ExecuteReader failed, so Close is wrapped to swallow
            ' the resulting exception.
            Try
                MyReader.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends non-blank codes at wKolku + 1 until the array is full; any further codes are
    ''' dropped. The blank test uses the trimmed text, but the original untrimmed text is what gets
    ''' stored.
    ''' </summary>
    Public Shared Sub DodajTipd(ByVal wSifDok As String, ByRef acTipd() As String, ByRef wKolku As Integer)

        Dim wTrSifDok As String
        wTrSifDok = wSifDok.Trim
        If wTrSifDok = "" Then
            Return
        End If
        If wKolku < UBound(acTipd) Then
            wKolku += 1
            acTipd(wKolku) = wSifDok
        End If
    End Sub

    ''' <summary>
    ''' F4 reloads the grid the same way IzvrsiObrabotka does, with "N".
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 Then
            Raspredelba("N")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' "+", "." or a space marks the current row through MarkUslovno with "1" and "11". Because
    ''' these always differ, a row with a positive DokrID always gets "+". "-" clears the marker.
    ''' Both move to the next row, and the totals are recomputed after every key.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim TekKey As String

        TekKey = e.KeyChar
        Select Case TekKey
            Case "+", ".", " "
                e.Handled = True
                If Konv.TxtVoInt(txtDokrID.Text) > 0 Then
                    MarkUslovno(txtDokrID.Text, "1", "11")
                End If
                MojList.OdiVoNarednaRedica()
            Case "-"
                txtPlus.Text = " "
                e.Handled = True
                MojList.OdiVoNarednaRedica()
        End Select
        PresmZbirovi()
    End Sub

    ''' <summary>
    ''' Sums the hidden tezina and volumen columns over rows 1 to BrojNaRedici whose marker is
    ''' exactly "+". The weight is shown divided by 1000 without rounding, and the volume is rounded
    ''' to three decimals.
    ''' </summary>
    Private Sub PresmZbirovi()
        Dim ap1 As Integer
        Dim wSegaTez As Decimal = 0.0
        Dim wSegaVolumen As Decimal = 0.0

        For ap1 = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", ap1) = "+" Then
                wSegaTez += Konv.TxtVoDec(MojList.Pole("tezina", ap1))
                wSegaVolumen += Konv.TxtVoDec(MojList.Pole("volumen", ap1))
            End If
        Next

        Me.lblTezina.Text = (wSegaTez / 1000).ToString
        Me.lblVolumen.Text = Math.Round(wSegaVolumen, 3).ToString

    End Sub

    ''' <summary>
    ''' Compares the trimmed old and new carrier codes for the current row and lets MarkUslovno set
    ''' the marker; it always returns True.
    ''' </summary>
    Private Function txtSifPrev_Izlez() As Boolean

        Dim wBesePrev As String
        Dim wSegaPrev As String
        Dim wDokrId As String

        wBesePrev = txtSifPrevStar.Text.Trim
        wSegaPrev = txtSifPrev.Text.Trim
        wDokrId = txtDokrID.Text.Trim

        MarkUslovno(wDokrId, wBesePrev, wSegaPrev)

        Return True

    End Function

    ''' <summary>
    ''' Has no effect unless the DokrID is a positive integer. For ("17","1","11") the row gets "+"
    ''' and Cepnato runs; for ("17","5","5") the marker is cleared to " ".
    ''' </summary>
    Private Sub MarkUslovno(ByVal wDokrId As String, ByVal wBesePrev As String, ByVal wSegaPrev As String)

        If Konv.TxtVoInt(wDokrId) > 0 Then
            If wBesePrev <> wSegaPrev Then
                txtPlus.Text = "+"
                Cepnato()
            Else
                txtPlus.Text = " "
            End If
        End If

    End Sub

    Private Sub Cepnato()

        OvozmoziKontroli(False)

    End Sub

    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)

    End Sub

    Private Sub OvozmPregl(ByVal Ovozm As Boolean)

        cmdLista.Enabled = Ovozm
        cmdListaMarkirani.Enabled = Ovozm
        cmdListaSite.Enabled = Ovozm
    End Sub


    ''' <summary>
    ''' A specific PosebniMaskiMozni value gets a three-entry list; every other value gets the
    ''' nine-entry list.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            Return New String() _
            {"a-zb-mark-prev" _
            , "a-pregl-obicdokr" _
            , "a-zatv-den-isp"
            }

        Else

            Return New String() _
              {"a-zb-mark-prev" _
              , "a-zb-prev-form" _
              , "-" _
              , "a-pregl-zbdok" _
              , "a-pregl-obicdokr" _
              , "a-KontrZbDok" _
              , "a-zatv-den-isp" _
              , "-" _
              , "a-otvzbfra"
              }
        End If
    End Function

    Private Sub cmdSiteIsprat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiteIsprat.Click

        Raspredelba("S")


    End Sub

    ''' <summary>
    ''' cmdRaspr.Enabled acts as a re-entry lock, so a second trigger while loading is ignored.
    ''' DoEvents lets the wait message paint before the blocking query. ZemiFakturi catches its own
    ''' errors, so the lock is always released.
    ''' </summary>
    Private Sub Raspredelba(ByVal wKoiMark As String)

        If Not cmdRaspr.Enabled Then Exit Sub

        cmdRaspr.Enabled = False

        PorakaCekajPredl.Javi()
        Application.DoEvents()
        ZemiFakturi(wKoiMark)
        PrikSumi(True)
        PorakaCekajPredl.Brisi()
        cmdRaspr.Enabled = True

    End Sub


    ''' <summary>
    ''' Clears the totals and leaves the grid with a single empty row.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()

        Me.lblTezina.Text = ""
        Me.lblVolumen.Text = ""

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

        OvozmoziKontroli(True)
        DefKontrola(True)

    End Sub

    ''' <summary>
    ''' Ends by reloading the grid with "N", the same as F4.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        OvozmoziKontroli(False)
        DefKontrola(True)   'zapoleti kade sto ke se snimi

        OvozmoziKontroli(True)
        Raspredelba("N")

    End Sub

    ''' <summary>
    ''' Runs in two passes over all grid rows. The first pass collects the distinct sifdok codes and
    ''' keeps those whose BazaTipDok has DaliFisc "D" or "V". The second pass sends each marked row
    ''' of a kept type to Pec1Fisk, then shows the counts and reloads with "S".
    ''' </summary>
    Private Sub VnesiSeZaFin()
        Dim wPodZaUpl As PodZaUpl
        Dim Greska As Greski
        Dim wFiskSmetki As Integer = 0
        Dim wFiskUpl As Integer = 0

        Dim BrRed As Integer = MojList.BrojNaRedici
        Dim siftd As String
        Dim ap1 As Integer
        Dim ap2 As Integer
        Dim DodBr As Integer = 0

        Dim wBazTipF As New BazaTipDok
        Dim wVecPostoi As Boolean

        OvozmoziKontroli(False)

        DefKontrola(True)

        Dim wMaxTipD As Integer = 10

        Dim wKoliku As Integer = -1
        Dim ArrTipDokUpl(wMaxTipD) As String
        ' The Sifra_Nal, Broj_nal and Kto must be resolved before anything is printed; if that
        ' fails, nothing is processed.
        If Not NajdiDok_TekNal(wPodZaUpl) Then
            Exit Sub
        End If

        wMaxTipD = 10
        wKoliku = -1
        Dim ArrTipDok(wMaxTipD) As String

        ' Every row is scanned here, marked or not, so the type list covers the whole grid.
        For ap1 = 1 To BrRed

            'prvo desifriranje na dokr-id
            siftd = MojList.Pole("sifdok", ap1).Trim
            If siftd <> "" Then
                wVecPostoi = False
                For ap2 = 0 To wKoliku
                    If ArrTipDok(ap2) = siftd Then
                        wVecPostoi = True
                        Exit For
                    End If
                Next
                If Not wVecPostoi Then
                    wKoliku += 1
                    ' Because DodBr stays 0, every new code after the first grows the array by
                    ' another ten slots.
                    If wKoliku > DodBr Then
                        wMaxTipD += 10
                        ReDim Preserve ArrTipDok(wMaxTipD)
                    End If
                    ArrTipDok(wKoliku) = siftd
                End If

            End If

        Next

        ' Cuts the array to exactly wKoliku + 1 entries. With no codes, wKoliku is -1 and ReDim
        ' gives an empty array, so the loops below do not run.
        wMaxTipD = wKoliku
        ReDim Preserve ArrTipDok(wMaxTipD)

        Dim wTipdFisk(wMaxTipD) As String

        wKoliku = -1
        For ap2 = 0 To wMaxTipD
            If wBazTipF.Podigni(ArrTipDok(ap2), PodigniOpcii.Postoecki, Greska) Then
                If wBazTipF.DaliFisc = "D" Or wBazTipF.DaliFisc = "V" Then
                    wKoliku += 1
                    wTipdFisk(wKoliku) = ArrTipDok(ap2)
                End If
            End If
        Next

        wMaxTipD = wKoliku
        ReDim Preserve wTipdFisk(wMaxTipD)

        For ap1 = 1 To BrRed

            Dim wDokrId As Integer = Konv.TxtVoInt(MojList.Pole("dokrid", ap1))

            Dim wPlus As String = MojList.Pole("plus", ap1)
            Dim wSifOe As String = Konv.ObjVoStr(MojList.Pole("sifoe", ap1))
            Dim wSifDok As String = Konv.ObjVoStr(MojList.Pole("sifdok", ap1))
            Dim wBrDok As String = Konv.ObjVoStr(MojList.Pole("brdok", ap1))
            ' wFiskSmetki counts only the rows where Pec1Fisk returned True; wFiskUpl is
            ' incremented inside Pec1Fisk through the ByRef argument.
            If wPlus = "+" Then
                For ap2 = 0 To wMaxTipD
                    If wSifDok = wTipdFisk(ap2) Then
                        If Not Pec1Fisk(wSifOe, wSifDok, wBrDok, wPodZaUpl, wFiskUpl) Then
                            Exit For
                        End If
                        wFiskSmetki += 1
                        Exit For
                    End If
                Next

            End If
        Next

        Dim wPorakaIspec() As String = {"Ispecateni ", wFiskSmetki.ToString, " smetki", ControlChars.NewLine, "Vneseni ", wFiskUpl.ToString, " uplati"}
        MessageBox.Show(String.Concat(wPorakaIspec))

        OvozmoziKontroli(True)

        Raspredelba("S")

    End Sub

    ''' <summary>
    ''' Returns False when the document is not found, already has Pec_Fisc above 0, or printing
    ''' throws. After printing it returns True if entries are not wanted or a kasa entry already
    ''' exists. Otherwise it builds a BazaFinDok and a BazaKasStav and saves both under one
    ''' transaction.
    ''' </summary>
    Private Function Pec1Fisk(ByVal wOE As String, ByVal wDok As String, ByVal wBroj As String _
           , ByVal wPodZaUpl As PodZaUpl, ByRef BrUpl As Integer) As Boolean
        Dim Greska As Greski
        Dim MojaTrans As SqlTransaction
        Dim wVoTrans As Boolean

        Dim MojaDokum As New BazaDokr
        Dim MojaFinDok As BazaFinDok
        Dim MojaKasStav As New BazaKasStav


        MojaFinDok = New BazaFinDok

        Try
            With MojaDokum
                .Sifra_oe = wOE
                .Sifra_dok = wDok
                .Broj_dok = wBroj

                ' A document is printed only if SostObj is DefiniranOdBaza once the three keys are
                ' set; otherwise a line is appended to TekstPoraki.
                If .SostObj <> SostDataObj.DefiniranOdBaza Then
                    TekstPoraki.Text &= "Ne postoi dok." & UnvFormat.OeDokBroj(wOE, wDok, wBroj) & ControlChars.NewLine
                    Return False
                End If

                If .Pec_Fisc > 0 Then
                    MessageBox.Show("Dok. " & UnvFormat.OeDokBroj(wOE, wDok, wBroj) & " e veke ispecaten na fisk.printer")
                    Return False
                End If

                PecatiFiskalna(wOE, wDok, wBroj)
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' When the parameter is not "D", the print alone counts as success.
        If wVnesiUpl <> "D" Then Return True

        Try
            'K A S A  P R I M I
            wVoTrans = False

            Dim wPostoiKasP As Boolean
            Dim wSifra_Nal As String = ""

            ' An existing entry for this DokrID makes the function return True without creating
            ' anything, so printing again never books a second payment.
            wPostoiKasP = PostoiKasaPrimi(MojaDokum.DokrID, wSifra_Nal)

            Dim wKasStavaOk As Boolean = True

            If Not wPostoiKasP Then

                wKasStavaOk = SpremiUpl(MojaFinDok, wPodZaUpl, MojaDokum)

            Else

                Return True
            End If
            If wKasStavaOk Then
                wKasStavaOk = SpremiKasa(MojaKasStav, wPodZaUpl, MojaDokum)
            End If
            If wKasStavaOk Then
                ' Both saves use MojaTrans. A failure in either one rolls back the whole
                ' transaction, and the function still returns True so the printed document is
                ' counted.
                MojaTrans = cn.BeginTransaction
                If Not MojaFinDok.Zacuvaj(Greska, MojaTrans) Then
                    MessageBox.Show("Ne e vnesena uplata za " & UnvFormat.OeDokBroj(wOE, wDok, wBroj) & ControlChars.NewLine & Greska.Poraka)
                    wKasStavaOk = False
                Else
                    wVoTrans = True
                End If
                If wKasStavaOk Then
                    If Not MojaKasStav.Zacuvaj(Greska, MojaTrans) Then
                        MessageBox.Show("Ne e vnesena kasa primi za " & UnvFormat.OeDokBroj(wOE, wDok, wBroj) & ControlChars.NewLine & Greska.Poraka)
                        MojaTrans.Rollback()
                    Else
                        MojaTrans.Commit()
                        ' wVoTrans is True only after the BazaFinDok save succeeded, so BrUpl
                        ' grows only on a commit.
                        If wVoTrans Then
                            BrUpl += 1
                        End If
                    End If
                Else
                    MojaTrans.Rollback()
                End If
                Return True
            End If

            ' Reached only when SpremiUpl or SpremiKasa returned False.
            MessageBox.Show("Ne se vneseni fin. dok.za " & UnvFormat.OeDokBroj(wOE, wDok, wBroj))
            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' MojaTrans may still be Nothing here, so the rollback is wrapped. With no Return in
            ' this path, the function ends with its default value of False.
            Try
                MojaTrans.Rollback()
            Catch
            End Try
        End Try
    End Function

    Private Sub PecatiFiskalna(ByVal wOE As String, ByVal wDok As String, ByVal wBroj As String)
        ' Zemi.FiscPrn equal to "D" selects IzvFiscDuna; any other value selects IzvFiscPrn.
        If Zemi.FiscPrn = "D" Then
            IzvFiscDuna.FiscSmetka(wOE, wDok, wBroj, True)

        Else
            IzvFiscPrn.FiscSmetka(wOE, wDok, wBroj, True, Nothing)
        End If
    End Sub

    Private Sub cmdFiskIUpl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFiskIUpl.Click
        VnesiSeZaFin()
    End Sub

    Private Sub cmdSiteMarkirani_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiteMarkirani.Click
        VnesiKasa()
    End Sub

    ''' <summary>
    ''' One BazaDokr instance is reused for every marked row by assigning new keys each time. A row
    ''' is saved only if the document is found, its Broj_nal is 0 and the opis column converts to an
    ''' amount above 0. For example, "150.50" is written to Kasa, while "" or "0" is skipped. A
    ''' failed save shows a message and the loop continues.
    ''' </summary>
    Private Sub VnesiKasa()
        Dim wMaxRedica As Integer = MojList.BrojNaRedici
        Dim wBazTipD As New BazaTipDok
        Dim wBazaDokr As New BazaDokr
        Dim wBrVnesUp As Integer = 0

        For ap1 As Integer = 1 To wMaxRedica

            If Konv.ObjVoStr(MojList.Pole("plus", ap1)) = "+" Then
                Dim wSifra_OE As String = Konv.ObjVoStr(MojList.Pole("sifoe", ap1))
                Dim wSifra_Dok As String = Konv.ObjVoStr(MojList.Pole("sifdok", ap1))
                Dim wBroj_Dok As String = Konv.ObjVoStr(MojList.Pole("brdok", ap1))
                Dim Greska As Greski

                wBazaDokr.Sifra_oe = wSifra_OE
                wBazaDokr.Sifra_dok = wSifra_Dok
                wBazaDokr.Broj_dok = wBroj_Dok

                If wBazaDokr.SostObj = SostDataObj.DefiniranOdBaza _
                    AndAlso wBazaDokr.Broj_nal = 0 AndAlso Konv.ObjVoDec(MojList.Pole("opis", ap1)) > 0 Then

                    wBazaDokr.Kasa = Konv.ObjVoDec(MojList.Pole("opis", ap1))
                    wBazaDokr.SpecFormaPec = ""
                    ' Recomputes the stored totals from the document's own DanDokCena, DanMagCena
                    ' and Kod_Danok after Kasa and SpecFormaPec change.
                    wBazaDokr.NajdiSmestiZbirovi(wBazaDokr.DanDokCena, wBazaDokr.DanMagCena, wBazaDokr.Kod_Danok)

                    If Not wBazaDokr.Zacuvaj(Greska) Then
                        MessageBox.Show("Ne e vnesena kasa za " & UnvFormat.OeDokBroj(wSifra_OE, wSifra_Dok, wBroj_Dok) & ControlChars.NewLine & Greska.Poraka)
                    End If

                End If
            End If

        Next

        Raspredelba("S")

    End Sub

    ''' <summary>
    ''' Resets the object and forces a new record, with the number taken from SledenBroj after
    ''' Sifra_OE and Sifra_Dok are assigned. The amount is the document's Toc200 and Brojdok holds
    ''' the formatted document reference. It always returns True.
    ''' </summary>
    Private Function SpremiUpl(ByRef MojFinDok As BazaFinDok, ByVal wPodZaUpl As PodZaUpl, ByVal MojDokr As BazaDokr) As Boolean
        With MojFinDok
            .Odnovo()
            .ForsNov = True
            .Sifra_OE = MojDokr.Sifra_oe
            .Sifra_Dok = wSifDokUpl
            .Broj_dok = .SledenBroj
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
    ''' Builds a new entry with P_I "P" for the document's Toc200. The DokrId stored here is the
    ''' same key that PostoiKasaPrimi passes to sp_PodigniKasStavSoDokrID. ProveriKonto is turned
    ''' off for this save. It always returns True.
    ''' </summary>
    Private Function SpremiKasa(ByRef MojKasStav As BazaKasStav, ByVal wPodZaUpl As PodZaUpl, ByVal MojDokr As BazaDokr) As Boolean
        With MojKasStav
            .Odnovo()
            .ForsNov = True
            .Sifra_Nal = wPodZaUpl.Sifra_Nal
            .P_I = "P"
            .Broj_dok = .SledenBroj
            .Broj_Nal = Konv.TxtVoInt(wPodZaUpl.Broj_nal)
            .Kto = wPodZaUpl.Kto
            .Iznos = MojDokr.Toc200
            .Datum_Dok = MojDokr.Datum_dok
            .Opis = UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok)
            .Sifra_Oe_Opc = MojDokr.Sifra_oe
            .Sifra_Div = MojDokr.Sifra_Div
            .DokrId = MojDokr.DokrID
            .ProveriKonto = False

        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the procedure yields at least one row, and sets Sifra_Nal from that first
    ''' row. It has no Try, so errors propagate to the Try in Pec1Fisk.
    ''' </summary>
    Private Function PostoiKasaPrimi(ByVal wDokrID As Integer, ByRef Sifra_Nal As String) As Boolean
        Dim MyCmd As SqlCommand
        Dim MyReader As SqlDataReader
        Dim wPostoiKas As Boolean = True    ' ja pretpostavuva deka ima zapis 

        MyCmd = New SqlCommand()

        With MyCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PodigniKasStavSoDokrID"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@DokrID", wDokrID))

            MyReader = .ExecuteReader

        End With
        Sifra_Nal = ""

        If MyReader.Read Then
            Sifra_Nal = Konv.ObjVoStr(MyReader.Item("Sifra_Nal")).Trim
            wPostoiKas = True
        Else
            wPostoiKas = False
        End If

        MyReader.Close()

        Return wPostoiKas

    End Function

    ''' <summary>
    ''' Runs the delete inside the caller's transaction and returns True only if ExecuteNonQuery did
    ''' not throw.
    ''' </summary>
    Private Function BrisiKasStavSoDokrId(ByVal wDokrId As Integer, ByVal MojaTrans As SqlTransaction) As Boolean

        Dim BrisiOk As Boolean = False

        Try
            Dim MyCmd As SqlCommand
            MyCmd = New SqlCommand
            With MyCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiKasStav_DokrID"
                .Connection = cn
                .Transaction = MojaTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", wDokrId))
                .ExecuteNonQuery()
                BrisiOk = True
            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return BrisiOk
    End Function

    ''' <summary>
    ''' Loads document type wSifDokUpl and takes its Sifra_Nal and the first whitespace-separated
    ''' token of KoeKto as Kto. For example, "1000 2000" gives "1000". It then lets NajdiTekNal fill
    ''' the number and date.
    ''' </summary>
    Private Function NajdiDok_TekNal(ByRef wPodZaUpl As PodZaUpl) As Boolean
        Dim Greska As Greski
        Dim wBazTipDok As New BazaTipDok
        Dim wBazBrNal As New BazaBrNal

        Try
            If Not wBazTipDok.Podigni(wSifDokUpl, PodigniOpcii.Postoecki, Greska) Then
                MessageBox.Show("Ne postoi tip dok. " & wSifDokUpl & " (postakata ne moze da prodolzi)")
                Return False
            End If
            wPodZaUpl.Sifra_Nal = wBazTipDok.Sifra_Nal.ToString

            Dim ArrPom() As String
            ArrPom = wBazTipDok.KoeKto.Split()
            wPodZaUpl.Kto = ArrPom(0).Trim
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


        Return NajdiTekNal(wPodZaUpl, wBazTipDok.Sifra_Nal.ToString)

    End Function

    ''' <summary>
    ''' Asks sp_DajNalogZaDatum for the latest number at the end date of the filter. If the returned
    ''' date equals txtDatPrevDo.Value exactly, including the time part, that number is used.
    ''' Otherwise the next free number is found and created with that date, Sts_kniz "N" and
    ''' VleguvaVoRekap "D".
    ''' </summary>
    Private Function NajdiTekNal(ByRef wPodZaUpl As PodZaUpl _
            , ByVal wSifNal As String) As Boolean
        Dim Gresk As Greski
        Dim MyCmd As New SqlCommand
        Dim wBazNalozi As New BazaNalozi


        Try
            wPodZaUpl.VoRed = False

            With MyCmd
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

                Dim wDatumNal As DateTime
                Dim wBrNal_ As Integer
                wDatumNal = Konv.ObjVoDate(.Parameters("@Tek_Datum_Nal").Value)
                wBrNal_ = Konv.ObjVoInt(.Parameters("@Broj_nal").Value)

                If wDatumNal = txtDatPrevDo.Value Then
                    wPodZaUpl.Sifra_Nal = wSifNal
                    wPodZaUpl.Broj_nal = wBrNal_.ToString
                    wPodZaUpl.Datum_Nal = wDatumNal
                    wPodZaUpl.VoRed = True
                Else    'ne gi ima ni ostanatite nalog
                    ' Probes upward from the returned number until Podigni finds no record. For
                    ' example, if the procedure returns 41, 42 already exists and 43 does not,
                    ' then 43 is created.
                    Do Until False  'da napravai nalog me toe vo den
                        wBrNal_ += 1
                        With wBazNalozi
                            .Odnovo()
                            .Sifra_Nal = wSifNal
                            .Broj_Nal = wBrNal_
                            If .Podigni(True, PodigniOpcii.Postoecki, Gresk) Then Continue Do
                        End With
                        Exit Do
                    Loop

                    With wBazNalozi
                        .Odnovo()
                        .Sifra_Nal = wSifNal
                        .Broj_Nal = wBrNal_
                        .Datum_Nal = txtDatPrevDo.Value
                        .Sts_kniz = "N"
                        .VleguvaVoRekap = "D"

                        If Not .Zacuvaj(Gresk) Then
                            MessageBox.Show("NE E NAPRAVEN NALOG 1 ZA TIP NALOG " & wSifNal & ControlChars.NewLine & Gresk.Poraka)
                            Return False
                        End If
                    End With

                    wPodZaUpl.Sifra_Nal = wSifNal
                    wPodZaUpl.Broj_nal = wBrNal_.ToString
                    wPodZaUpl.Datum_Nal = txtDatPrevDo.Value
                    wPodZaUpl.VoRed = True
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True
    End Function

End Class
