' Lets the user load EDI orders into an editable grid, mark rows with "+", and then apply the
' chosen status to every marked order. The filters are a unit or unit group, a document group, a
' date range and optionally a sales rep. ZemiNaracki fills the grid from the stored procedure
' sp_Pregl_Edi_Narac for a mark-mode letter (N, D, T, otherwise S), and CistPregled maps the same
' letters onto NaracEDIPregled to print a report through IzvEDI.PreglNarac instead. Marking a row,
' either with "+" or by changing its status code, locks the date range and the load buttons until
' processing or cancel unlocks them, so pending marks cannot be overwritten by a reload.
' IzvrsiObrabotka walks the marked rows, optionally checks the credit limit in DozvLimit, skips
' orders that are already realised, and writes the status through PostaviStatus. DrugoLoad must
' run before any load or report, because it creates the wait messages both of them use.
Imports System.Resources
Imports System.Data.SqlClient
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' Form built on ObrOpst: header filter controls sit in grboxOsn, the order grid MojList sits in
''' pnlStavki, and the ObrOpst overrides below handle drawing, loading, cancelling and processing.
''' </summary>
Public Class ObrMarkEDINarac
    Inherits ObrOpst

    ''' <summary>
    ''' Parameter defaults for the unit-group and document-group filters, read and trimmed once when
    ''' the form object is created; DrugoLoad uses them only when the matching ZemiKonfig value is
    ''' blank.
    ''' </summary>
    Dim wMarkEdiPrevZaGrOe As String = TekParam.ZemiStr("MarkEdiPrevZaGrOe").Trim()
    Dim wMarkEdiPrevZaGrNar As String = TekParam.ZemiStr("MarkEdiPrevZaGrNar").Trim()

    ''' <summary>
    ''' When this parameter is "D", IzvrsiObrabotka runs DozvLimit for each marked row that carries
    ''' a status code.
    ''' </summary>
    Dim LimitPoDiv As String = TekParam.ZemiStr("LimitPoDiv")
    ''' <summary>
    ''' In DozvLimit's single-limit branch, "Z" turns an exceeded limit into a hard refusal; any
    ''' other value lets the user confirm the overrun.
    ''' </summary>
    Dim bVednasLimit As String = TekParam.ZemiStr("komint_vednas_limit")
    ''' <summary>
    ''' True while focus is in a grid text box (set by Pole_Enter1) and False while it is in a
    ''' header control (set by Pole_Enter); MozePreviewNavig returns the opposite.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    ''' <summary>
    ''' Order grid; its columns are built in NacrtajEkran, and ZemiNaracki fills each row from a
    ''' 24-element array whose positions must follow that column order.
    ''' </summary>
    Private WithEvents MojList As NasLstEd

    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Wait messages created in DrugoLoad: PorakaCekajTemp wraps report generation in CistPregled
    ''' and PorakaCekajPredl wraps grid loading in Raspredelba.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor

    Private lblSifOe As New Label
    Private lblSifGrOe As New Label
    Private lblLegenda As New Label
    Private lblDatumPrev As New Label

    Private lblSifraPrevStavi As New Label
    Private lblSifraPrevFilter As New Label

    Private lblMarkirani As New Label
    Private lblMarkiraniOpis As New Label
    Private lblIzberi As New Label
    Private lblImeOe As New Label

    Private lblImeGrOe As New Label
    Private lblImePrevStavi As New Label
    Private lblImePrevFilter As New Label

    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private WithEvents txtSifGrOe As New TugaSifra("GrOrg", 6, lblImeGrOe, True, Nothing)

    Private WithEvents txtDatumPrev As New DatumTextBox
    Private WithEvents txtDatPrevDo As New DatumTextBox

    Private lblSifKomerc As New Label
    Private lblImeKomerc As New Label
    Private WithEvents txtSifKomerc As New TugaSifra("Patnici", lblImeKomerc, Nothing, True)

    Private lblTezOp As New Label
    Private lblVolOp As New Label
    Private lblTezina As New Label
    Private lblVolumen As New Label

    Private lblRaspr As New Label
    Private lblLista As New Label

    Private WithEvents cmdRaspr As New Button
    Private WithEvents cmdRasprPregl As New Button
    Private WithEvents cmdSiteIsprat As New Button
    Private WithEvents cmdSiteIspratPregl As New Button
    Private WithEvents cmdSiteMarkirani As New Button
    Private WithEvents cmdSiteMarkiraniPregl As New Button
    Private WithEvents cmdNarArtikli As New Button
    Private WithEvents cmdNarTekStatus As New Button
    Private WithEvents cmdNarTekStatusPregl As New Button

    Private grboxOsn As New GroupBox

    ''' <summary>
    ''' Editing box of the "plus" column; a "+" here marks the row for IzvrsiObrabotka and makes
    ''' PresmZbirovi count its weight and volume.
    ''' </summary>
    Private WithEvents txtPlus As New OpstTextBox

    Private txtImeStsNar As New OpstTextBox
    Private WithEvents txtSifra_StsNar As New TugaSifra("TipStsNarac", txtImeStsNar, Nothing, True)
    ''' <summary>
    ''' Holds the row's status code as loaded or as last left (column besesifstatusnar);
    ''' txtSifra_StsNar_Izlez compares the current code against it to decide whether to mark the
    ''' row.
    ''' </summary>
    Private txtSifra_StsNarStar As New OpstTextBox
    Private txtImeOperOper As New OpstTextBox
    Private WithEvents txtOperOper As New TugaSifra("Operatori", 6, txtImeOperOper, Nothing)
    Private txtOperOperStar As New OpstTextBox

    Private txtOeNarBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtDDokr As New OpstTextBox
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtAdresa As New OpstTextBox
    Private txtPatnik As New OpstTextBox
    Private txtOe As New OpstTextBox
    Private txtSifra_Nar As New OpstTextBox
    Private txtBroj_Nar As New OpstTextBox
    Private txtNarID As New OpstTextBox
    Private txtTezina As New NumTextBox
    Private txtVolumen As New OpstTextBox

    Private txtOpis As New OpstTextBox

    ''' <summary>
    ''' Column odivonarstatus: the status code that the "+" key copies into an empty status cell;
    ''' when it is blank, "+" does not mark the row.
    ''' </summary>
    Private txtOdiVoSifra_StatusNar As New OpstTextBox

    Private bIznosFormat As String
    Private bTezinaFormat As String

    Private pnlStavki As New Panel

    Private bPoslKopce As String = "S"

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)
    Private lblKojDatum As New Label
    Private WithEvents chKojDatum As New OpstCheckBox
    Private lblImeGrNar As New Label
    Private lblGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrDok", 3, lblImeGrNar, True, Nothing)
    Private lblSifra_Oper_Oper As New Label
    Private lblImeOper_Oper As New Label
    Private txtSifraOper_OperFilter As New TugaSifra("Operatori", 6, lblImeOper_Oper, GreskaProv)
    Private lblSamoRealiz As New Label
    Private WithEvents chSamoRealiz As New OpstCheckBox

    ''' <summary>
    ''' Report variant passed to IzvEDI.PreglNarac; CistPregled maps the letters N, D, T and S onto
    ''' these members.
    ''' </summary>
    Public Enum NaracEDIPregled
        Nemarkirani
        Markirani
        TekovenSTATUS
        SITE
    End Enum

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MeniLevo.DeaktLevo()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        ImaPonisti = True
    End Function

    ''' <summary>
    ''' Lays out the header group first (filters, load and report buttons, sort list, legend) and
    ''' then the grid panel; the Enter handlers are attached and the grid is started only after
    ''' every control exists.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me


        ' The form height comes from TocnaVisina, which returns 620.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)

        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGrOe, txtSifGrOe, lblImeGrOe, 15)
        lblImeOe.SendToBack()

        DodPoleOpis("m-grnar", 5, lblGrNar, txtGrNar, lblImeGrNar, 20)

        DodPoleOpis("p-komerc", 3, lblSifKomerc, txtSifKomerc, lblImeKomerc, 15)

        DodPoleDesno("neisporacani", 5, lblSamoRealiz, chSamoRealiz)


        DodPole("p-dat_naracka", 8, lblDatumPrev, txtDatumPrev)
        DodPoleDesnoBezLbl(8, txtDatPrevDo, lblDatumPrev, 23)
        lblDatumPrev.Text = lblDatumPrev.Text.Trim & " " & resTek.GetStrRob("p-od_do")


        ' The checkbox that sends @SamoNeRealizirani is moved onto the sales-rep row, aligned with
        ' the date-to box, and brought to the front so it stays visible and clickable where it
        ' overlaps other controls.
        lblSamoRealiz.Left = txtDatPrevDo.Left + 15
        chSamoRealiz.Left = txtDatPrevDo.Left


        lblSamoRealiz.Top = txtSifKomerc.Top
        chSamoRealiz.Top = txtSifKomerc.Top
        chSamoRealiz.BringToFront()
        lblSamoRealiz.BringToFront()

        chSamoRealiz.Checked = False

        ' The first button row loads the grid through Raspredelba, and the second row below it
        ' prints the matching reports through CistPregled; the column offsets 30, 46 and 63 keep
        ' each report button under its load button.
        DodPole("prazen", 15, lblRaspr, cmdRaspr)
        cmdRaspr.Text = resTek.GetStrRob("site-nemarkir") & " (F4)"

        DodPoleDesnoBezLbl(15, cmdSiteIsprat, lblRaspr, 30)
        cmdSiteIsprat.Text = resTek.GetStrRob("site-narac")

        DodPoleDesnoBezLbl(15, cmdSiteMarkirani, lblRaspr, 46)
        cmdSiteMarkirani.Text = resTek.GetStrRob("site-markirani")

        DodPoleDesno("p-podr", 9, lblPodr, lstPodr)

        ' The sort-list label is narrowed and shortened, and the list is placed 5 pixels to its
        ' right.
        lblPodr.Width -= 70
        lblPodr.Height -= 8
        lblPodr.Left = lblSifraPrevFilter.Left
        lstPodr.Left = lblPodr.Left + lblPodr.Width + 5

        lblPodr.BringToFront()
        lstPodr.BringToFront()

        DodPoleDesnoBezLbl(15, cmdNarTekStatus, lblLista, 63)
        cmdNarTekStatus.Text = resTek.GetStrRob("naracka-tekStatus")

        DodPole("prazen", 15, lblRaspr, cmdRasprPregl)
        cmdRasprPregl.Text = resTek.GetStrRob("site-nemarkir-pregl")

        DodPoleDesnoBezLbl(15, cmdSiteIspratPregl, lblRaspr, 30)
        cmdSiteIspratPregl.Text = resTek.GetStrRob("site-narac-pregl")

        DodPoleDesnoBezLbl(15, cmdSiteMarkiraniPregl, lblRaspr, 46)
        cmdSiteMarkiraniPregl.Text = resTek.GetStrRob("site-markirani-pregl")

        DodPoleDesnoBezLbl(15, cmdNarTekStatusPregl, lblLista, 63)
        cmdNarTekStatusPregl.Text = resTek.GetStrRob("naracka-tekStatus-pregl")

        DodLabela("prazen", lblLegenda)
        lblLegenda.Text = resTek.GetStrRob("vlez_naracka_dropcii")
        lblLegenda.Font = lblImeKomerc.Font

        ZavrsiGroup(1200)

        NovBezGroup()

        Dim POpis As New Font(TekProm.fontTek, 10), PNum As New Font(TekProm.fontTekNum, 10), POpisFixed As New Font(TekProm.fontTekNum, 10), PLabela As New Font(TekProm.fontTekNum, 9)
        ' The grid panel starts below the header group; DrugoLoad later resets its width to 1260
        ' and the grid's width to 1240.
        pnlStavki.Location = New Point(5, 214)
        txtOeNarBroj.Font = PNum
        txtDatum.Font = PNum
        txtPlus.Font = PNum
        txtIznos.Font = PNum
        txtOe.Font = PNum
        txtDDokr.Font = PNum
        txtOpis.Font = POpis
        txtOperOper.Font = PNum

        pnlStavki.Size = New Size(1275, 315)

        With Me
            MojList = New NasLstEd("MojListZbPrev", 1, 5, 1255, 310, Nothing, True, POpisFixed, POpis)
            With MojList
                .TabIndex = 0 'e za listata
                .MozeBrisenjeRed = True
                .PocniCrtanje()


                .SpecFontKoloni = True 'ova e vo slucaj site PNum koloni i treba Font POpisFixed-no da se polava poseen font
                ' Columns are added in the order that the bStavArr positions in ZemiNaracki
                ' follow: plus is 0, sifstatusnar is 1, and so on up to odivonarstatus at 23.
                ' Inserting or moving a column shifts every later index.
                .DodajKolona("plus", "", txtPlus, 22, False, Nothing)
                ' Leaving the status cell runs txtSifra_StsNar_Izlez, which marks the row when the
                ' code has changed.
                .DodajKolona("sifstatusnar", resTek.GetStrRob("m-sifstsnar"), txtSifra_StsNar, 45, False, AddressOf txtSifra_StsNar_Izlez)
                ' Zero-width columns carry values that later code reads back by column name
                ' (previous status, operator, order keys, NarId, weight, volume).
                .DodajKolona("besesifstatusnar", "", txtSifra_StsNarStar, 0, True, Nothing)
                .DodajKolona("imestsnar", resTek.GetStrRob("m-imestsnar"), txtImeStsNar, 70, True, Nothing)


                .DodajKolona("operoper", "", txtOperOper, 0, True, Nothing)
                .DodajKolona("imeoperoper", "", txtImeOperOper, 0, True, Nothing)
                .DodajKolona("oenarbroj", resTek.GetStrRob("m-naracki"), txtOeNarBroj, 90, True, Nothing)


                .DodajKolona("datum", resTek.GetStrRob("dat-nar"), txtDatum, 90, True, Nothing)
                .DodajKolona("ddokr", resTek.GetStrRob("mp-Identif_br_edi"), txtDDokr, 125, True, Nothing)
                .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 75, True, Nothing)
                .DodajKolona("sifkup", "", txtSifKup, 0, True, Nothing)
                .DodajKolona("sifobj", "", txtSifObj, 0, True, Nothing)
                .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 150, True, Nothing)
                .DodajKolona("adresa", resTek.GetStrRob("m-adresa"), txtAdresa, 75, True, Nothing)
                .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True, Nothing)
                .DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True, Nothing)
                .DodajKolona("sifoe", "", txtOe, 0, True, Nothing)
                .DodajKolona("sifnar", "", txtSifra_Nar, 0, True, Nothing)
                .DodajKolona("brnar", "", txtBroj_Nar, 0, True, Nothing)
                .DodajKolona("narid", "", txtNarID, 0, True, Nothing)
                .DodajKolona("tezina", resTek.GetStrRob("tezina"), txtTezina, 0, True, Nothing)
                .DodajKolona("volumen", "", txtVolumen, 0, True, Nothing)

                .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 130, False, Nothing)

                .DodajKolona("odivonarstatus", "", txtOdiVoSifra_StatusNar, 20, False, Nothing)

                .DodajRedica()

                .ZavrsiCrtanje()

                .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            End With
            ' The editing boxes go into the same panel as the grid, which is also how
            ' DodajHandleri finds them through pnlStavki.Controls; txtDatum's DatumBox is added
            ' separately.
            pnlStavki.Controls.AddRange(New System.Windows.Forms.Control() {MojList, txtPlus, txtSifra_StsNar, txtImeStsNar, txtOperOper, txtImeOperOper, txtOeNarBroj, txtDatum, txtDatum.DatumBox, txtDDokr, txtIznos, txtImeKup, txtAdresa, txtImeGrad, txtOe, txtSifra_Nar, txtBroj_Nar, txtNarID, txtTezina, txtVolumen, txtOpis, txtOdiVoSifra_StatusNar})
            .Controls.AddRange(New System.Windows.Forms.Control() {pnlStavki})
        End With

        ZavrsiNovBezGroup()

        ' Must come after the AddRange calls above, because handlers are attached only to controls
        ' that are already in grboxOsn and pnlStavki.
        DodajHandleri()

        MojList.Pocni()

        ' The mark column holds one character: "+" marks the row and "-" writes a space.
        txtPlus.MaxLength = 1

    End Sub

    Protected Overloads Overrides Function BojaPozadinaAktuelna() As Color
        BojaPozadinaAktuelna = Color.LightYellow
    End Function

    ''' <summary>
    ''' Resets the header defaults. The unit comes from the mark_fors_oe parameter: "N" forces it
    ''' blank and any other non-empty value is prefilled. For the unit group and the document group,
    ''' a ZemiKonfig value wins over the parameter that was read at construction.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtSifOe.Text = ""
        txtSifOe.Enabled = True
        txtSifGrOe.Enabled = True

        Dim wMarkFors_Oe As String = TekParam.ZemiStr("mark_fors_oe").Trim()
        If wMarkFors_Oe = "N" Then
            txtSifOe.Text = ""
        ElseIf wMarkFors_Oe <> "" Then
            txtSifOe.Text = wMarkFors_Oe
        End If

        If Zemi.ZemiKonfig("MarkEDIPrevZaGrOe").Trim() <> "" Then
            txtSifGrOe.Text = Zemi.ZemiKonfig("MarkEDIPrevZaGrOe").Trim()
            txtSifOe.Enabled = True
        ElseIf wMarkEdiPrevZaGrOe <> "" Then 'taka sto ne pravam nikakva konverzija tuku samo prakjam emt ne zaboravi
            txtSifGrOe.Text = wMarkEdiPrevZaGrOe
            txtSifOe.Enabled = True
        End If

        If Zemi.ZemiKonfig("MarkEDIPrevZaGrNar").Trim() <> "" Then
            txtGrNar.Text = Zemi.ZemiKonfig("MarkEDIPrevZaGrNar").Trim()
            txtGrNar.Enabled = True
        ElseIf wMarkEdiPrevZaGrNar <> "" Then 'taka sto ne pravam nikakva konverzija tuku samo prakjam emt ne zaboravi
            txtGrNar.Text = wMarkEdiPrevZaGrNar
            txtGrNar.Enabled = True
        End If

        ' Both wait messages are created only here; Raspredelba and CistPregled call Javi and
        ' Brisi on them, and would raise a null reference if they ran before this point.
        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        ForsirajNajlevo()

        pnlStavki.BackColor = pnlLev.BackColor
        pnlStavki.Width = 1260
        MojList.Width = 1240
        Me.Width = 1280

        txtImeOperOper.ReadOnly = True

        TekstPoraki.Visible = False

        DefKontrola(True)


        PopolniListi()

        lblPodr.BringToFront()

    End Sub

    ''' <summary>
    ''' Fills the sort list with four entries: display text from resources, value set to the sort
    ''' code. The order G, P, D, V matters, because ZemiNaracki maps list positions 0 to 3 onto
    ''' those codes.
    ''' </summary>
    Private Sub PopolniListi()
        Dim tmpLista As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With tmpLista
            .Add(New ArrListBox(resTek.GetStrRob("p-po_grad"), "G"))
            .Add(New ArrListBox(resTek.GetStrRob("p-komerc"), "P"))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), "D"))
            .Add(New ArrListBox(resTek.GetStrRob("p-po_datvnes"), "V"))
        End With

        With lstPodr
            .DataSource = tmpLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With


    End Sub

    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 620
    End Function

    ''' <summary>
    ''' Attaches Pole_Enter to header controls and Pole_Enter1 to each OpstTextBox in the grid
    ''' panel, so bGridAktiven tracks which area last received focus.
    ''' </summary>
    Private Sub DodajHandleri()

        DodajHandleriBlok(grboxOsn)

        Dim c As Control
        For Each c In pnlStavki.Controls

            If TypeOf c Is OpstTextBox Then
                AddHandler c.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Visits only the block's direct children, and only text boxes, date boxes and buttons get the
    ''' handler; other header controls leave bGridAktiven unchanged.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim c As Control

        For Each c In MojBlok.Controls


            If TypeOf c Is OpstTextBox OrElse TypeOf c Is DatumTextBox OrElse TypeOf c Is Button Then
                AddHandler c.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            MozePreviewNavig = False
        Else
            MozePreviewNavig = True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica

        PrikSumi(False)

    End Sub

    Private Sub PrikSumi(ByVal SoVkupno As Boolean)

    End Sub

    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtTezina.PostaviFormat(3, 3, 1000000000, bTezinaFormat)
    End Sub

    ''' <summary>
    ''' Row callback: resets the row colour to 0 and returns True in every case.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim BojaRed As Integer

        BojaRed = 0

        MojList.PostaviBoja(BojaRed)


        OdiVoNovRed = True
    End Function

    ''' <summary>
    ''' Loads the grid for a mark mode (N, D, T, anything else is sent as S). It refuses to run
    ''' without a unit or unit group, and without at least one order type in the chosen document
    ''' group. Only filled filters are added as parameters, so blank ones are omitted rather than
    ''' sent empty. Each result row becomes one grid row, and in mode D the weight and volume of all
    ''' loaded rows are also totalled.
    ''' </summary>
    Private Sub ZemiNaracki(ByVal wKoiMark As String)
        Dim SqlKomanda As New SqlCommand
        Dim SqlCit As SqlDataReader
        Dim PPodred As String = "G"
        Dim Narac As String
        Dim wSif_Nar As Integer, wGkPred As String, wComnad As String
        Dim InStor As String
        Dim wKoiKomInt As String, wIzborNoDiv As DaNe, wFilterP As OpstListBox
        Dim wStavki As Boolean
        Dim wKolkuTip As Integer

        InStor = "sp_Pregl_Edi_Narac"
        wGkPred = "N"

        If txtSifOe.Text = "" AndAlso txtSifGrOe.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' wNar_Tip serves only as a presence check: DodajTipNarOdGrupa replaces it with an array
        ' sized to the group and fills it with the group's order types, and the list itself is not
        ' sent to the procedure.
        Dim wNar_Tip(0 To 3) As String

        wNar_Tip(0) = ""
        wNar_Tip(1) = ""
        wNar_Tip(2) = ""
        wNar_Tip(3) = ""
        wKolkuTip = -1
        DodajTipNarOdGrupa(wNar_Tip, wKolkuTip)

        ' Slot 0 stays blank when the group cannot be read or has no entries of kind "N", so such
        ' a group stops the load.
        If wNar_Tip(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        ' The sort code is taken from the list's TopIndex: 0 keeps G, 1 gives P, 2 gives D and 3
        ' gives V, matching the order set in PopolniListi.
        Dim PSel As Integer
        PSel = lstPodr.TopIndex

        lstPodr.SetSelected(PSel, True)
        If lstPodr.TopIndex = 1 Then
            PPodred = "P"
        ElseIf lstPodr.TopIndex = 2 Then
            PPodred = "D"
        ElseIf lstPodr.TopIndex = 3 Then
            PPodred = "V"
        End If

        lblTezina.Text = ""
        lblVolumen.Text = ""
        Dim wTezina As Decimal = 0, wVolumen As Decimal = 0

        Try


            With SqlKomanda
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = InStor

                If txtSifOe.Text <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text))
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@KoiOe", txtSifGrOe.Text))
                End If

                If txtGrNar.Text.Trim.ToUpper <> "" Then
                    .Parameters.Add(New SqlParameter("@SifGrDok", txtGrNar.Text.Trim.ToUpper))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatPrevDo.Value))
                If txtSifKomerc.Text <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifKomerc.Text))


                If PPodred = "" Then
                    .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Podred", PPodred))
                End If

                ' @KojDatum is always sent as "P" here, whatever chKojDatum holds.
                .Parameters.Add(New SqlParameter("@KojDatum", "P"))
                If wKoiMark = "N" Then
                    .Parameters.Add(New SqlParameter("@KoiMark", "N"))
                ElseIf wKoiMark = "D" Then
                    .Parameters.Add(New SqlParameter("@KoiMark", "D"))
                ElseIf wKoiMark = "T" Then
                    .Parameters.Add(New SqlParameter("@KoiMark", "T"))
                Else
                    .Parameters.Add(New SqlParameter("@KoiMark", "S"))
                End If


                If chSamoRealiz.Checked Then
                    .Parameters.Add(New SqlParameter("@SamoNeRealizirani", "D"))
                End If

                SqlCit = .ExecuteReader
            End With
            Dim NetoIznos As Decimal, TekFakNar As Boolean
            Dim DatumNar As DateTime, DatumIsp As DateTime
            Dim Tocki As Decimal, wSifOE As String, wSifNar As String, wBrNar As String, wNarZapl As String, wDNarID As Integer
            Dim wSifObj As String, wNazivPat As String
            Dim wAdresa As String, wISifDokNar As String, wImeDokNar As String
            Dim wSif_StatusNar As String
            Dim bStavArr() As String, ImeDok As String, ImeObj As String, BrojEdiDStat As String, IdentifBr As String
            Dim wSif_KomercPat As String, wImeMesto As String, wSifraPrev As String, wSifaPrev As String, wImePrev As String
            Dim sTezina As Decimal, sVolumen As Decimal, wOpis As String, wSifStaruStat As String
            Dim D_Sifra_Oe As String, wSifra_StsNar As String
            Dim wSifra_Oper_Oper As String, wIme_Oper As String, DaliDev As String

            MojList.PocniCrtanje()
            MojList.BrisiLista()

            While SqlCit.Read
                wSifra_StsNar = Konv.ObjVoStr(SqlCit!Sifra_StsNar)
                wSif_StatusNar = Konv.ObjVoStr(SqlCit!ImeStsNar)

                NetoIznos = Konv.ObjVoDec(SqlCit!Toc200)
                DatumNar = Konv.ObjVoDate(SqlCit!Datum_Nar)
                DatumIsp = Konv.ObjVoDate(SqlCit!Dat_Isporaka)
                wSifOE = Konv.ObjVoStr(SqlCit!Sifra_oe)
                wSifNar = Konv.ObjVoStr(SqlCit!Sifra_Nar)
                wBrNar = Konv.ObjVoStr(SqlCit!Broj_Nar)
                ' The order number shown in the grid combines unit, order code and number through
                ' UnvFormat.OeDokBroj; the three parts also go into separate zero-width columns
                ' for later lookups.
                Dim OeBrojDokNar As String = UnvFormat.OeDokBroj(wSifOE, wSifNar, wBrNar)
                wDNarID = Konv.ObjVoInt(SqlCit!NarId)
                wSifObj = Konv.ObjVoStr(SqlCit!Sifra_Kup)
                wSifraPrev = Konv.ObjVoStr(SqlCit!Sifra_Obj)
                wISifDokNar = Konv.ObjVoStr(SqlCit!ImeKup)
                ImeObj = Konv.ObjVoStr(SqlCit!ImeObj)
                ' Customer and object names are joined with one space and trimmed, so a blank
                ' object name leaves just the customer name.
                wISifDokNar = (wISifDokNar.Trim & " " & ImeObj).Trim

                wImeMesto = Konv.ObjVoStr(SqlCit!ImeGrad)
                wSif_KomercPat = Konv.ObjVoStr(SqlCit!Sifra_Pat)
                wAdresa = Konv.ObjVoStr(SqlCit!Adresa)
                wSifaPrev = Konv.ObjVoStr(SqlCit!Sifra_Prev)
                wImePrev = Konv.ObjVoStr(SqlCit!ImePrev)
                ' Weight is divided by 1000, so 2500 from the database shows as 2.5; volume is
                ' used as read.
                sTezina = Konv.ObjVoDec(SqlCit!Tezina) / 1000
                sVolumen = Konv.ObjVoDec(SqlCit!Volumen)
                wOpis = Konv.ObjVoStr(SqlCit!Opis)
                wSifStaruStat = Konv.ObjVoStr(SqlCit!OdiVo_Sifra_StsNar)

                ' Label totals are built during loading only when listing marked orders; in the
                ' other modes PresmZbirovi totals the rows marked "+" once the user types in the
                ' mark column.
                If wKoiMark = "D" Then
                    wTezina += sTezina
                    wVolumen += sVolumen
                End If
                D_Sifra_Oe = Konv.ObjVoStr(SqlCit!DSifra_Oe).Trim
                BrojEdiDStat = Konv.ObjVoStr(SqlCit!Identif_br).Trim
                wSifra_Oper_Oper = Konv.ObjVoStr(SqlCit!Sifra_Oper_Oper)
                wIme_Oper = Konv.ObjVoStr(SqlCit!Ime_Oper)
                DaliDev = Konv.ObjVoStr(SqlCit!DaliDev)
                ' Positions follow the grid's column order from NacrtajEkran. Positions 1 and 2
                ' both get the loaded status, so the current and previous status start out equal,
                ' and txtSifra_StsNar_Izlez marks a row only after the user changes it.
                ReDim bStavArr(0 To 23)
                ' A space rather than "+", so every loaded row starts unmarked.
                bStavArr(0) = " "
                bStavArr(1) = wSifra_StsNar
                bStavArr(2) = wSifra_StsNar
                bStavArr(3) = wSif_StatusNar
                bStavArr(4) = wSifra_Oper_Oper
                bStavArr(5) = wIme_Oper
                bStavArr(6) = OeBrojDokNar
                bStavArr(7) = DatumNar.Date.ToString()
                bStavArr(8) = BrojEdiDStat
                bStavArr(9) = NetoIznos.ToString(bIznosFormat)
                bStavArr(10) = wSifObj
                bStavArr(11) = wSifraPrev
                bStavArr(12) = wISifDokNar
                bStavArr(13) = wAdresa
                bStavArr(14) = wImeMesto
                bStavArr(15) = wSif_KomercPat
                bStavArr(16) = wSifOE
                bStavArr(17) = wSifNar
                bStavArr(18) = wBrNar
                bStavArr(19) = wDNarID.ToString()
                bStavArr(20) = sTezina.ToString()
                bStavArr(21) = sVolumen.ToString()
                bStavArr(22) = wOpis.ToString()
                bStavArr(23) = wSifStaruStat

                MojList.DodajRedica(bStavArr)
            End While


            SqlCit.Close()

            ' Same parameterless DodajRedica call as in NacrtajEkran and IzvrsiPonistuvanje, made
            ' before drawing ends.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

            If wKoiMark = "D" Then
                lblTezina.Text = System.Math.Round(wTezina, 3).ToString(bTezinaFormat)
                lblVolumen.Text = System.Math.Round(wVolumen, 3).ToString()
            End If

        Catch ex As Exception
            ' The reader may never have been opened if ExecuteReader failed, so closing it is
            ' wrapped in its own Try, and any failure there is ignored before the original message
            ' is shown.
            Try
                SqlCit.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Skips codes that are blank after trimming; otherwise it stores the code as given at index
    ''' wKolku + 1 and advances wKolku, which therefore holds the last filled index (-1 for none).
    ''' When wKolku already equals UBound(acTipd), the code is dropped without notice; for example,
    ''' UBound 3 with wKolku 3 adds nothing.
    ''' </summary>
    Public Shared Sub DodajTipd(ByVal wSifDok As String, ByRef acTipd() As String, ByRef wKolku As Integer)
        Dim SifDok As String
        SifDok = wSifDok.Trim
        If SifDok = "" Then Exit Sub

        If wKolku < UBound(acTipd) Then
            wKolku += 1
            acTipd(wKolku) = wSifDok
        End If

    End Sub

    ''' <summary>
    ''' F4 is the shortcut shown on cmdRaspr and loads the unmarked orders the same way; Raspredelba
    ''' ignores it while marks are pending.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 Then
            Raspredelba("N")
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' In the status and operator cells, "*" opens the current order and "/" offers the options
    ''' menu; setting Handled keeps the character out of the cell.
    ''' </summary>
    Private Sub txtDrg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        txtSifra_StsNar.KeyPress, _
        txtOperOper.KeyPress

        Select Case CStr(e.KeyChar)
            Case "*"
                e.Handled = True
                CistoVleziVoNar()

            Case "/"
                e.Handled = True
                CistoRazniOpcii()
        End Select
    End Sub


    ''' <summary>
    ''' "+" marks the row only when it has a positive order id, a target status in odivonarstatus
    ''' and an empty status cell. The target then becomes both the current and the previous status,
    ''' so leaving the cell later does not count as a change; reloads are locked and focus moves to
    ''' the next row. "-" unmarks the row by writing a space. After every key, the weight and volume
    ''' totals are recomputed.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Select Case CStr(e.KeyChar)
            Case "+"
                e.Handled = True
                If Konv.TxtVoInt(txtNarID.Text) > 0 Then
                    If txtOdiVoSifra_StatusNar.Text.Trim <> "" Then
                        Dim wOstavanje As Boolean = False
                        ' When the status cell is already filled, "+" leaves the row as it is.
                        If txtSifra_StsNar.Text.Trim = "" Then txtSifra_StsNar.Text = txtOdiVoSifra_StatusNar.Text.Trim : txtSifra_StsNarStar.Text = txtSifra_StsNar.Text : wOstavanje = True

                        If wOstavanje Then

                            txtPlus.Text = "+"
                            Cepnato()
                            MojList.OdiVoNarednaRedica()
                        End If
                    End If
                End If

            Case "*"
                e.Handled = True
                CistoVleziVoNar()
            Case "/"
                e.Handled = True
                CistoRazniOpcii()

            ' Unmarking does not unlock the header controls; only processing or cancel does that.
            Case "-"
                txtPlus.Text = " "
                e.Handled = True
                MojList.OdiVoNarednaRedica()
        End Select
        PresmZbirovi()
    End Sub

    ''' <summary>
    ''' Totals weight and volume over rows 1 to BrojNaRedici whose mark is "+". For example, two
    ''' marked rows of 1.250 and 0.750 give a weight of 2, shown with bTezinaFormat; volume is
    ''' rounded to 3 decimals.
    ''' </summary>
    Private Sub PresmZbirovi()
        Dim PResi As Integer
        Dim sTezina As Decimal = 0, sVolumen As Decimal = 0
        For PResi = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", PResi) = "+" Then
                sTezina += Konv.TxtVoDec(MojList.Pole("tezina", PResi))
                sVolumen += Konv.TxtVoDec(MojList.Pole("volumen", PResi))
            End If
        Next
        lblTezina.Text = sTezina.ToString(bTezinaFormat)
        lblVolumen.Text = System.Math.Round(sVolumen, 3).ToString()
    End Sub


    ''' <summary>
    ''' Exit callback of the status column. It marks the row when the code differs from the stored
    ''' previous one, then stores the current code as previous, so leaving again without a change
    ''' does nothing; it returns True in every case.
    ''' </summary>
    Private Function txtSifra_StsNar_Izlez() As Boolean
        Dim BeseSifra_StatusNar As String, SegaSifra_StatusNar As String, wNarID As String
        BeseSifra_StatusNar = txtSifra_StsNarStar.Text.Trim
        SegaSifra_StatusNar = txtSifra_StsNar.Text.Trim
        wNarID = txtNarID.Text.Trim
        MarkUslovno(wNarID, BeseSifra_StatusNar, SegaSifra_StatusNar)
        txtSifra_StsNarStar.Text = txtSifra_StsNar.Text
        txtSifra_StsNar_Izlez = True
    End Function

    ''' <summary>
    ''' Only rows with a positive order id are marked, and the codes are compared after trimming, so
    ''' a change in spaces alone does not mark the row.
    ''' </summary>
    Private Sub MarkUslovno(ByVal wNarId As String, ByVal wBeseStsNar As String, ByVal wSegaStsNar As String)
        If Konv.TxtVoInt(wNarId) > 0 AndAlso wBeseStsNar <> wSegaStsNar Then
            txtPlus.Text = "+"
            Cepnato()
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever a row gets marked; it locks the reload controls so pending marks cannot be
    ''' discarded by loading another list.
    ''' </summary>
    Private Sub Cepnato()
        OvozmoziKontroli(False)
    End Sub

    ''' <summary>
    ''' Switches the date range and the three load buttons for unmarked, all and marked orders.
    ''' cmdNarTekStatus is not switched here, but Raspredelba still refuses it while cmdRaspr is
    ''' disabled.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)

        txtDatumPrev.Enabled = Ovozm : txtDatPrevDo.Enabled = Ovozm


        cmdRaspr.Enabled = Ovozm : cmdSiteIsprat.Enabled = Ovozm : cmdSiteMarkirani.Enabled = Ovozm

    End Sub

    Private Sub OvozmPregl(ByVal Ovozm As Boolean)

        cmdNarArtikli.Enabled = Ovozm

    End Sub

    ''' <summary>
    ''' Load buttons pass the mark-mode letter to Raspredelba: N for unmarked, S for all, D for
    ''' marked, T for current status.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        Raspredelba("N")
    End Sub

    Private Sub cmdSiteIsprat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteIsprat.Click
        Raspredelba("S")
    End Sub

    Private Sub cmdSiteMarkirani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteMarkirani.Click
        Raspredelba("D")
    End Sub


    Private Sub cmdNarTekStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNarTekStatus.Click
        Raspredelba("T") 'tekoven status
    End Sub


    ''' <summary>
    ''' Report buttons pass the same letters to CistPregled.
    ''' </summary>
    Private Sub cmdRasprPregl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRasprPregl.Click
        CistPregled("N")
    End Sub

    Private Sub cmdSiteIspratPregl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteIspratPregl.Click
        CistPregled("S")
    End Sub

    Private Sub cmdSiteMarkiraniPregl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteMarkiraniPregl.Click
        CistPregled("D")
    End Sub


    Private Sub cmdNarTekStatusPregl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNarTekStatusPregl.Click
        CistPregled("T") 'tekoven status
    End Sub


    ''' <summary>
    ''' Shared by every load button and by F4. cmdRaspr's Enabled state doubles as the gate: it is
    ''' False while marks are pending and while a load is running, so a click arriving during
    ''' Application.DoEvents returns at once. Focus ends in the mark column so marking can start
    ''' right away.
    ''' </summary>
    Private Sub Raspredelba(ByVal wKoiMark As String)
        If Not cmdRaspr.Enabled Then Exit Sub
        cmdRaspr.Enabled = False
        PorakaCekajPredl.Javi()
        Application.DoEvents()
        ZemiNaracki(wKoiMark)
        PrikSumi(True)
        PorakaCekajPredl.Brisi()
        cmdRaspr.Enabled = True
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Cancel: empties the grid and the totals and unlocks the reload controls, which discards any
    ''' marks not yet applied.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        lblTezina.Text = ""
        lblVolumen.Text = ""

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

        OvozmoziKontroli(True)
        DefKontrola(True)


    End Sub

    ''' <summary>
    ''' Applies the marks. Each row with "+" and a positive order id is first checked against the
    ''' customer limit, when LimitPoDiv is "D" and the row has a status code, and then checked for
    ''' realisation. An already realised order only produces a message; otherwise its status is
    ''' written with PostaviStatus outside any transaction. Rows are handled independently, so a
    ''' refusal on one row does not stop the rest.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        OvozmoziKontroli(False)
        DefKontrola(True)

        Dim SiteRb As Integer, JeOK As Boolean
        Dim wBrM As String, wIznosDolZemi As Decimal
        Dim JaZemi As Integer, KolkuviRed As Integer
        Dim zPresmetaj As Boolean
        Dim wSifStsNar, wSifStaruStat, wSife, wSifNar, wBrNar, wSifOE, wPlusMark As String, wBrNarac As String, wImeKup, wPodred, WSifTNar As String, wDatumDok As DateTime, wSifObj As String
        Dim wNarId As Int32, wdviz As String, wOpis As String, wOpisOE As String, wOpisNar As String, wPrevSif As String, wImePrev As String, wOperOper As String
        For KolkuviRed = 1 To MojList.BrojNaRedici

            wSifStaruStat = MojList.Pole("besesifstatusnar", KolkuviRed).Trim()
            wSifStsNar = MojList.Pole("sifstatusnar", KolkuviRed).Trim()
            wNarId = Konv.TxtVoInt(MojList.Pole("narid", KolkuviRed))
            wDatumDok = Konv.ObjVoDate(MojList.Pole("datisp", KolkuviRed))
            wOperOper = MojList.Pole("operoper", KolkuviRed)
            wPlusMark = MojList.Pole("plus", KolkuviRed)

            If wPlusMark = "+" AndAlso wNarId > 0 Then

                wSifOE = Konv.ObjVoStr(MojList.Pole("sifoe", KolkuviRed))
                wSife = Konv.ObjVoStr(MojList.Pole("sifdok", KolkuviRed))
                wBrNar = Konv.ObjVoStr(MojList.Pole("brdok", KolkuviRed))
                wOpis = Konv.ObjVoStr(MojList.Pole("opis", KolkuviRed))
                JeOK = True
                If LimitPoDiv = "D" Then
                    Dim wkomint As String, wSifOE1 As String, wSifNar1 As String, wBrNar1 As String
                    wkomint = MojList.Pole("sifkup", KolkuviRed).Trim
                    wSifOE1 = MojList.Pole("sifoe", KolkuviRed).Trim

                    wSifNar1 = MojList.Pole("sifnar", KolkuviRed).Trim

                    wBrNar1 = MojList.Pole("brnar", KolkuviRed).Trim
                    Dim wIznos As Decimal
                    wIznos = Konv.TxtVoDec(MojList.Pole("iznos", KolkuviRed))
                    If wSifStsNar <> "" Then JeOK = DozvLimit(wkomint, Konv.ObjVoDec(MojList.Pole("iznos", KolkuviRed)), wSifOE1, wSifNar1, wBrNar1)
                End If

                If JeOK Then
                    Dim AlreadyRealised As Int32, DokZ As String
                    JeOK = Not UnvNarForm.DaliRealiziranNarID(wNarId, AlreadyRealised, DokZ)
                    Dim wPoraka As String
                    If JeOK Then
                        If wSifStsNar <> "" Then JeOK = PostaviStatus(wSifStsNar, wNarId, Nothing, Nothing)
                    Else
                        ' The resource text has "__" replaced by the grid's order number, and DokZ
                        ' from the realisation check is appended.
                        wPoraka = resTek.GetStrRob("nar-pocnat-dokr").Replace("__", Konv.ObjVoStr(MojList.Pole("oenarbroj", KolkuviRed)))
                        wPoraka &= " " & DokZ
                        Msg.Kazi(EkranOpst.PrefixNeKod & wPoraka)
                    End If
                End If

            End If


        Next


        ' Unlocking must come first; otherwise Raspredelba's Enabled check would skip the reload.
        ' Afterwards the unmarked list is shown, whichever list was on screen before.
        OvozmoziKontroli(True)
        Raspredelba("N")
    End Sub

    ''' <summary>
    ''' Decides whether a customer may take this amount. A blank customer, or one with neither a
    ''' division limit nor a positive single limit, is allowed. With division limits, wSaldoMinDD
    ''' must not exceed 0.9, and the order's items must map to exactly one division whose limit is
    ''' exceeded by no more than 1 after adding the amount. Otherwise, balance plus amount may
    ''' exceed the single limit by at most 0.9, or the user must confirm when bVednasLimit is not
    ''' "Z".
    ''' </summary>
    Private Function DozvLimit(ByVal wSifKup As String, ByVal wIznos As Decimal, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String) As Boolean
        If wSifKup = "" Then DozvLimit = True : Exit Function 'da ima nekoi andardi po ducan sto ne vneseni

        Dim LimPod As Boolean
        Dim LimitDolzi As Decimal, BadLimit As Boolean, grLimit As Greski
        Dim wImaLimitPoDiv As Int32
        Dim Podat() As String, akDDEU As String, Dev As BazaKomint
        Dim wSaldoKniz As Decimal, wSaldoMinDD As Decimal


        DozvLimit = True

        Dev = New BazaKomint

        LimitDolzi = 0
        wImaLimitPoDiv = 0
        UnvFin.ImaLimitPoDiv(wSifKup, wImaLimitPoDiv)

        If wImaLimitPoDiv > 0 Then
            LimPod = True
        Else

            LimPod = False
            ' The single limit is read from the customer record only when no division limit
            ' exists; if the record cannot be loaded, LimitDolzi stays 0 and no check runs.
            If Dev.Podigni(wSifKup, PodigniOpcii.Postoecki, grLimit) Then LimitDolzi = Dev.LimitDolzi
        End If
        If LimitDolzi > 0 OrElse LimPod Then
            Dim SlDolzi As Decimal, wSaldo As Decimal
            Dim aSalDolzi() As String
            If LimPod Then


                UnvFin.SaldoKup(wSifKup, False, wSaldoKniz, wSaldoMinDD, -1)
                If wSaldoMinDD > 0.9 Then
                    Msg.Por("imadospdol", "Komint: " & wSifKup)
                    DozvLimit = False
                    Exit Function
                End If

                ' OpredeliDivizija always returns at least one element, so Podat(0) is safe. More
                ' than one element means items from several divisions; a single blank element
                ' means no division was found.
                OpredeliDivizija(Podat, wSifOE, wSifNar, wBrNar)

                If UBound(Podat) > 0 Then
                    Msg.Por("artrazldiv", "Komint: " & wSifKup)
                    DozvLimit = False
                    Exit Function
                ElseIf Podat(0) = "" Then
                    Msg.Por("imaartbezdiv", "Komint: " & wSifKup)
                    DozvLimit = False
                    Exit Function
                End If

                Dim LimDolzi As Decimal = 0
                akDDEU = Podat(0)

                ' For example, saldo 900, amount 150 and division limit 1000 give 50, which is
                ' above 1, so the order is refused; with amount 100 the excess is 0 and it passes.
                ' The saldo used is the one after DajLimitZaDivizija returns.
                UnvFin.DajLimitZaDivizija(wSifKup, Konv.TxtVoInt(akDDEU), LimDolzi, wSaldoKniz)
                If wSaldoKniz + wIznos - LimDolzi > 1 Then
                    Msg.Por("nadminat-limit", "(limit=" & LimDolzi.ToString & ") za " & (wSaldoKniz + wIznos - LimDolzi).ToString & " Komint: " & wSifKup)
                    DozvLimit = False
                    Exit Function
                End If
            Else

                UnvFin.SaldoKup(wSifKup, False, wSaldoKniz, wSaldoMinDD)

                ' For example, limit 1000, saldo 800 and amount 200.50 give 0.50, which is within
                ' the 0.9 tolerance; amount 201 gives 1, which triggers the limit handling.
                wSaldo = (wSaldoKniz + wIznos) - LimitDolzi

                If wSaldo > 0.9 Then
                    If bVednasLimit = "Z" Then
                        Msg.Por("nadminat-limit", "(limit=" & LimitDolzi.ToString & ") za " & wSaldo.ToString & " Komint: " & wSifKup)
                        DozvLimit = False
                        Exit Function
                    Else
                        ' When Norrelor returns False the row is refused; otherwise the overrun is
                        ' accepted.
                        If Not Msg.Norrelor("nadminat-limit", " Komint: " & wSifKup & "(limit=" & LimitDolzi.ToString & ") za " & wSaldo.ToString & " den", DaNe.Ne, True) Then DozvLimit = False : Exit Function
                    End If
                End If

            End If
        End If


    End Function
    ''' <summary>
    ''' Lists the divisions of one order's items through sp_DajDivzaNaracka. The array starts as one
    ''' blank element and the first row overwrites it, so an empty result still yields one blank
    ''' entry. On error the message is shown and whatever was read so far is returned.
    ''' </summary>
    Private Sub OpredeliDivizija(ByRef wSifDiv() As String, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String)
        Dim SqlKomanda As New SqlCommand
        Dim SqlCit As SqlDataReader
        Dim wPrenosIznosBesamo As Decimal, wKurs As Decimal, wBroj As Integer = -1
        ReDim wSifDiv(0 To 0)

        Try
            With SqlKomanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDivzaNaracka"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOE))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifNar))
                .Parameters.Add(New SqlParameter("@Broj_Nar", wBrNar))
                SqlCit = .ExecuteReader
            End With
            Dim wSifDivde As String
            While SqlCit.Read

                wBroj += 1
                ReDim Preserve wSifDiv(0 To wBroj)
                wSifDivde = Konv.ObjVoStr(SqlCit!Sifra_Div)
                wSifDiv(wBroj) = wSifDivde


            End While
            SqlCit.Close()

        Catch ex As Exception
            If SqlCit IsNot Nothing AndAlso Not SqlCit.IsClosed Then SqlCit.Close()
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Shared Function PostaviStatus(ByVal wSif_StatusNar As String, ByVal wNarId As Integer, ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim SqlKomanda As New SqlCommand
        Dim InStor As String

        InStor = "SP_Postavi_NarStatus"
        If wSif_StatusNar.Trim = "" OrElse wNarId <= 0 Then PostaviStatus = False : Exit Function
        Try
            With SqlKomanda
                .CommandType = CommandType.StoredProcedure
                .CommandText = InStor
                .Connection = cn
                If Not (sqlTrans Is Nothing) Then .Transaction = sqlTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarId", wNarId))
                .Parameters.Add(New SqlParameter("@Sifra_StsNar", wSif_StatusNar))

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()


                If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    PostaviStatus = True
                Else
                    PostaviStatus = False
                End If
            End With
        Catch ex As Exception
            PostaviStatus = False
            If Not (wPoraka Is Nothing) Then wPoraka = ex.GetBaseException.ToString
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

    End Function

    Private Sub cmdNarArtikli_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNarArtikli.Click

        CistPregled("A")

    End Sub

    ''' <summary>
    ''' Prints a report for the current filters instead of filling the grid. T gives TekovenSTATUS,
    ''' N gives Nemarkirani, D gives Markirani, and S or any other letter, including A from
    ''' cmdNarArtikli, gives SITE. cmdNarArtikli is disabled while the report runs.
    ''' </summary>
    Private Sub CistPregled(ByVal wKoiMark As String) 'koj od gridovi

        Dim PregledTip As NaracEDIPregled, KojMark As String, ListaNar As String, Datum_Prev_Do As String, Kojadat As String, Brojki As Integer, wOdDatum As DateTime

        OvozmPregl(False)

        If wKoiMark = "D" Then
        ElseIf wKoiMark = "S" Then
        ElseIf wKoiMark = "T" Then
        End If


        Dim wVkFakDI As DaNe

        FormListaNar(ListaNar)

        KojMark = "D"

        If wKoiMark = "T" Then KojMark = "T" 'tekoven status

        If chKojDatum.Checked Then Kojadat = "D" Else Kojadat = "N"

        PregledTip = NaracEDIPregled.SITE

        If wKoiMark.ToUpper = "T" Then
            PregledTip = NaracEDIPregled.TekovenSTATUS
        ElseIf wKoiMark.ToUpper = "N" Then
            PregledTip = NaracEDIPregled.Nemarkirani
        ElseIf wKoiMark.ToUpper = "D" Then
            PregledTip = NaracEDIPregled.Markirani
        ElseIf wKoiMark.ToUpper = "S" Then
            PregledTip = NaracEDIPregled.SITE

        End If
        PorakaCekajTemp.Javi()

        Application.DoEvents()

        ' Unit, unit group, the date range as strings and the upper-cased document group are
        ' passed; the sales rep, sort list and unrealised checkbox do not take part in this call.
        IzvEDI.PreglNarac("G", txtSifOe.Text, txtSifGrOe.Text, txtDatumPrev.Value.ToString, txtDatPrevDo.Value.ToString, "", Podreduvanje.Nema, "", "", txtGrNar.Text.Trim.ToUpper, DaNe.Ne, DaNe.Ne, DaNe.Ne, PregledTip)


        PorakaCekajTemp.Brisi()


        OvozmPregl(True)


        DefKontrola(False)


    End Sub

    ''' <summary>
    ''' Normalises the document group to upper case and shows its name; an unknown code is cleared
    ''' together with its name.
    ''' </summary>
    Private Sub txtGrNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrNar.Validated
        Dim SegaRe As String, ImeGrDok As String
        SegaRe = txtGrNar.Text.Trim.ToUpper
        txtGrNar.Text = SegaRe
        If SegaRe = "" Then
            lblImeGrNar.Text = ""
            Exit Sub
        End If

        If BazaTenokGrDok.DajGrDok(SegaRe, ImeGrDok) Then

            lblImeGrNar.Text = ImeGrDok
        Else
            txtGrNar.Text = ""
            lblImeGrNar.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Collects the order types of the document group in txtGrNar. acTipd is replaced by an array
    ''' with one slot more than the group has entries, and wKolkuTipd is advanced once per added
    ''' type. For example, a group of 3 entries, 2 of kind "N", yields 4 slots and moves wKolkuTipd
    ''' from -1 to 1. If the group cannot be read, both arguments are left as passed.
    ''' </summary>
    Private Sub DodajTipNarOdGrupa(ByRef acTipd() As String, ByRef wKolkuTipd As Integer)
        Dim wSifGrDok As String, DistGrDok() As BazaTenokGrDok.GrDokStru, a1 As Integer
        wSifGrDok = txtGrNar.Text.Trim.ToUpper

        ReDim DistGrDok(0 To -1)

        If Not BazaTenokGrDok.DajSGrDok(wSifGrDok, DistGrDok) Then Exit Sub


        If DistGrDok Is Nothing Then Exit Sub

        Dim MaxHowmany As Integer = DistGrDok.Length
        ReDim acTipd(0 To MaxHowmany)


        For a1 = 0 To MaxHowmany - 1
            If DistGrDok(a1).Dok_Ili_Nar = "N" Then DodajTipd(DistGrDok(a1).Sifra_DokNar.ToString(), acTipd, wKolkuTipd)
        Next

    End Sub

    ''' <summary>
    ''' Builds comma-separated text from the order types collected by DodajTipNarOdGrupa, taking the
    ''' entries at indexes 0 to HowMany-1.
    ''' </summary>
    Private Sub FormListaNar(ByRef wListaNar As String)
        Dim wTipd() As String = {"", "", "", ""}, [LooP] As Integer, HowMany As Integer, l As Integer
        HowMany = -1 : DodajTipNarOdGrupa(wTipd, HowMany)

        wListaNar = ""
        For l = 0 To HowMany - 1
            If wListaNar <> "" Then wListaNar &= ","
            wListaNar &= wTipd(l)
        Next
    End Sub

    ''' <summary>
    ''' Opens order entry for the current row through the a-profak menu action, using the row's unit
    ''' prefixed with DirNal, its order code and its number.
    ''' </summary>
    Private Sub CistoVleziVoNar()
        MeniAktSite.MeniAkt("a-profak", "DirNal" & txtOe.Text, txtSifra_Nar.Text, txtBroj_Nar.Text, Me)
    End Sub


    ''' <summary>
    ''' Options menu for the current row, with GrStav starting at 1. Choice 1 shows the order
    ''' through IzvMater.Naracka, choice 2 opens it the same way as "*", and choice 3 runs
    ''' UnvFin.SaldoKup for the row's customer with its second argument True.
    ''' </summary>
    Private Sub CistoRazniOpcii()
        Dim GrStav As Integer = 1, wSaldoKniz As Decimal, wSaldoMinDd As Decimal
        Dim PrasaListaGr() As String = {resTek.GetStrRob("pregled-nar-whm"), resTek.GetStrRob("vlez-vo-nar-whm"), resTek.GetStrRob("p-saldo")}
        If Izbor.OpciiGrp("prazen", PrasaListaGr, GrStav) Then
            If GrStav = 1 Then
                IzvMater.Naracka("E", txtOe.Text, txtSifra_Nar.Text.Trim, txtBroj_Nar.Text.Trim, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
            ElseIf GrStav = 2 Then
                CistoVleziVoNar()
            ElseIf GrStav = 3 Then
                Dim wSifKup As String
                wSifKup = txtSifKup.Text.Trim
                UnvFin.SaldoKup(wSifKup, True, wSaldoKniz, wSaldoMinDd)
            End If
        End If
    End Sub

End Class
