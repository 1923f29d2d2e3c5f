' Builds a parameter screen for an account card report and runs the report from it, in one of two
' modes chosen by sAnalSint ("A" or any other value). NacrtajEkran lays out the controls,
' DrugoLoad sets captions, defaults and list contents, and IzvrsiPrikaz reads the controls and
' starts the report. When a komint is entered, IzvrsiPrikaz calls IzvFin for that single komint;
' otherwise it runs a stored procedure to list the accounts in the range and calls
' IzvNal.AnalKartKto once per account that passes the privilege filter. The AnalSint property sets
' the mode that all three steps read, so it must be assigned before the screen is drawn. Validated
' and CheckedChanged handlers keep paired fields consistent and show or hide dependent controls.
Imports System.Data.SqlClient

Public Class PodgKartAnal
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by several TugaSifra fields; NacrtajEkran binds it to this form as its container.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Dim cPrivFilt As PrivFilt

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label

    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label

    Dim lblKto As New Label
    Dim lblImeKto As New Label

    Dim lblKtoDo As New Label
    Dim lblImeKtoDo As New Label

    Dim lblSKto As New Label
    Dim lblSImeKto As New Label

    Dim lblSKtoDo As New Label
    Dim lblSImeKtoDo As New Label

    Dim lblTipNal As New Label
    Dim lblImeTipNal As New Label

    Dim lblDatNalOd, lblDatNalDo As New Label
    Dim grboxDoluGore As New GroupBox
    Dim grboxKojIzv As New GroupBox
    Dim grboxOpt As New GroupBox
    ''' <summary>
    ''' One account code and name row read from the stored procedure's result set.
    ''' </summary>
    Private Structure SiteKonta
        Public SifraKonto As String
        Public ImeKonto As String
    End Structure
    ''' <summary>
    ''' Rebuilt on every IzvrsiPrikaz run from the stored procedure rows and then walked by index.
    ''' </summary>
    Dim KoiKonta() As SiteKonta
    Dim lblDev As New Label
    Dim lblSoSubAnal As New Label
    Dim lblPoDatNal As New Label
    Dim lblPoDatDok As New Label

    Dim grboxPodr As New GroupBox
    Dim lblKom As New Label
    Dim lblImeKom As New Label

    Dim lblVal As New Label
    Dim lblImeVal As New Label

    Dim lblGodina As New Label
    Dim DelovGodina As Integer

    Dim lblStavki As New Label
    Dim chStavki As OpstCheckBox

    Dim lblGrpKomint As New Label
    Dim chGrpKomint As OpstCheckBox
    Dim lblDivizija As New Label
    Dim lblImeDivizija As New Label

    Dim lblPoDivizii As New Label
    Dim lblFirParal As New Label
    ''' <summary>
    ''' Parallel arrays filled by UnvFunkcii.DajFirParal: entry i of FirmiParal is the display text
    ''' and entry i of BaziParal is the value in the lstFirParal items.
    ''' </summary>
    Dim BaziParal() As String
    Dim FirmiParal() As String
    ''' <summary>
    ''' Receives the two remaining outputs of DajFirParal, which this form never reads.
    ''' </summary>
    Dim Prazno() As String
    Dim lblMstTros As New Label
    Dim lblVidTros As New Label
    Dim lbl4VidTros As New Label
    Dim lblBrNal As New Label

    ''' <summary>
    ''' "A" selects the layout, fields and procedure for the A mode; any other value selects the
    ''' other one.
    ''' </summary>
    Dim sAnalSint As String

    ''' <summary>
    ''' Creates every control before InitializeComponent so layout and handlers work on existing
    ''' objects; assigning the fields named in Handles clauses is what attaches those handlers.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        txtKto = New TugaSifra("Anal", 10, lblImeKto, True, GreskaProv)
        txtKtoDo = New TugaSifra("Anal", 10, lblImeKtoDo, True, GreskaProv)
        txtSKto = New TugaSifra("Sint", 3, lblSImeKto, True, GreskaProv)
        txtSKtoDo = New TugaSifra("Sint", 3, lblSImeKtoDo, True, GreskaProv)

        txtTipNal = New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)

        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        optTipBr = New OpstRadioButton
        optTipBrDat = New OpstRadioButton
        optTipBrKto = New OpstRadioButton
        optTipBrKtoDat = New OpstRadioButton
        optTipBrSintKto = New OpstRadioButton
        optMesec = New OpstRadioButton
        optNeGrp = New OpstRadioButton
        optOrgEd = New OpstRadioButton
        optTipNal = New OpstRadioButton
        optPoDiv = New OpstRadioButton

        chDev = New OpstCheckBox
        chSoSubAnal = New OpstCheckBox
        optPoDatNal = New OpstRadioButton
        optPoDatDok = New OpstRadioButton
        optPoDok = New OpstRadioButton

        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)
        txtVal = New TugaSifra("KrsLista", 3, lblImeVal, Nothing)

        txtGodina = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        ' Read once at construction; DrugoLoad uses it to preset the year picker.
        DelovGodina = Konv.ObjVoInt(TekParam.DelovGod)

        chStavki = New OpstCheckBox
        chGrpKomint = New OpstCheckBox
        txtDivizija = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
        chPoDivizii = New OpstCheckBox

        lstFirParal = New OpstChkListBox
        lstMstTros = New OpstChkListBox
        lstVidTros = New OpstChkListBox
        lst4VidTros = New OpstChkListBox

        txtBrNal = New OpstTextBox

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    ''' <summary>
    ''' Layout runs top to bottom inside the current container: NovBezGroup or NovGroupRadio opens a
    ''' block, the DodPole calls place rows, and the matching Zavrsi call closes it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kartanal", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Levo
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 12, lblDev, chDev)
        DodPoleMe("prazen", 12, lblSoSubAnal, chSoSubAnal)

        ' Only one pair of account fields is placed, so which range IzvrsiPrikaz reads depends on
        ' the same mode test.
        If sAnalSint = "A" Then
            DodPoleOpisMe("m-kto", 9, lblKto, txtKto, lblImeKto, 10)
            DodPoleOpisMe("prazen", 9, lblKtoDo, txtKtoDo, lblImeKtoDo, 10)
        Else
            DodPoleOpisMe("m-kto", 4, lblSKto, txtSKto, lblSImeKto, 10)
            DodPoleOpisMe("prazen", 4, lblSKtoDo, txtSKtoDo, lblSImeKtoDo, 10)
        End If

        NadoluTekMe(0.01)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' Places the end date to the right of the start date on the same row, sharing lblDatNalOd.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)

        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        If sAnalSint = "A" Then
            DodPoleMe("m-brnal", 8, lblBrNal, txtBrNal)
        End If


        ZavrsiNovBezGroup()

        NovGroupRadio(grboxPodr, pnlLev, "p-podr")

        DodPoleRadio("p-po_datdok", optPoDatDok)
        DodPoleRadio("p-po_datnal", optPoDatNal)
        DodPoleRadio("p-po_dok", optPoDok)

        optPoDatNal.Checked = True

        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxOpt, pnlLev, "p-group_by")
        DodPoleRadio("p-ne", optNeGrp)
        ' The A mode offers the OE and date, type, number groupings; the other mode offers the
        ' three groupings that include an account instead.
        If sAnalSint = "A" Then
            DodPoleRadio("p-OE", optOrgEd)
            DodPoleRadio("prazen", optTipBrDat)
        End If
        DodPoleRadio("prazen", optTipBr)

        If sAnalSint <> "A" Then
            DodPoleRadio("prazen", optTipBrKto)
        End If

        If sAnalSint <> "A" Then
            DodPoleRadio("prazen", optTipBrKtoDat)
        End If
        If sAnalSint <> "A" Then
            DodPoleRadio("prazen", optTipBrSintKto)
        End If

        DodPoleRadio("p-mesec", optMesec)

        DodPoleRadio("p-TN", optTipNal)
        DodPoleCheckBox("p-stavki", chStavki)

        ' No grouping is the default, which leaves GrpPM as "N" in IzvrsiPrikaz.
        optNeGrp.Checked = True

        ' The division grouping is only placed when DivizSpec is "D" or "T"; DrugoLoad then hides
        ' it until chPoDivizii is checked.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-podiv"), optPoDiv)
        End If

        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleMe("prazen", 20, lblGrpKomint, chGrpKomint)
        ZavrsiNovBezGroup()


        'Desno
        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-godina", 5, lblGodina, txtGodina)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-podiv"), 18, lblPoDivizii, chPoDivizii)
        End If

        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)
        ' The cost lists are placed for these settings, but DrugoLoad hides them all and only
        ' chPoDivizii_CheckedChanged shows them.
        If TekParam.DivizSpec = "T" OrElse TekParam.AnalMestoTros = "D" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetrosm"), 14, lblMstTros, lstMstTros)
            NadoluTekMe(3)
        End If
        If TekParam.DivizSpec = "T" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetrosv"), 14, lblVidTros, lstVidTros)
            NadoluTekMe(3)
            DodPoleMe(AltIm.NajdiOpcImeMaska("drugtros"), 14, lbl4VidTros, lst4VidTros)
        End If
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub


    ''' <summary>
    ''' In the non-A mode the komint field is hidden, so IzvrsiPrikaz never takes its komint
    ''' branches there.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sAnalSint = "A" Then
            Me.ActiveControl = txtKto
        Else
            Me.ActiveControl = txtSKto
            lblKom.Visible = False
            txtKom.Visible = False
        End If
        chDev.Text = resTek.GetStrRob("p-dev_kart")
        chSoSubAnal.Text = resTek.GetStrRob("p-so_subanal")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)


        optTipBr.Text = resTek.GetStrRob("m-tip") & ", " & resTek.GetStrRob("broj")
        optTipBrDat.Text = resTek.GetStrRob("datum") & ", " & resTek.GetStrRob("m-tip") & ", " & resTek.GetStrRob("broj")
        optTipBrKto.Text = resTek.GetStrRob("m-tip") & ", " & resTek.GetStrRob("broj") & ", " & resTek.GetStrRob("m-kto")
        optTipBrKtoDat.Text = resTek.GetStrRob("datum") & ", " & resTek.GetStrRob("m-tip") & ", " & resTek.GetStrRob("broj") & ", " & resTek.GetStrRob("m-kto")
        optTipBrSintKto.Text = resTek.GetStrRob("m-tip") & ", " & resTek.GetStrRob("broj") & ", " & resTek.GetStrRob("m-sint")


        ' Because day and month are both 01, the built string parses to the first day of that year
        ' under either day-first or month-first cultures; when DelovGodina is 0 the picker keeps
        ' its own value.
        If DelovGodina <> 0 Then
            txtGodina.Value = Convert.ToDateTime("01/01/" & Konv.ObjVoStr(DelovGodina))
        End If
        ' Format "yyyy" with an up-down control lets the user change only the year, which is all
        ' IzvrsiPrikaz reads from it.
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "yyyy"
        txtGodina.ShowUpDown = True
        chStavki.CheckState = CheckState.Checked
        lblStavki.SendToBack()

        txtVal.Visible = False
        lblVal.Visible = False
        lblImeVal.Visible = False

        ' Shifts both group boxes up by 30 pixels in the non-A mode and the option box by 5 in the
        ' A mode.
        If sAnalSint <> "A" Then
            grboxPodr.Top -= 30
            grboxOpt.Top -= 30
        Else
            grboxOpt.Top -= 5
        End If

        chGrpKomint.Text = resTek.GetStrRob("p-group_by") & " " & LCase(resTek.GetStrRob("komint"))
        ' Moved up 150 pixels and aligned with the ordering box; it stays hidden until chSoSubAnal
        ' is checked.
        chGrpKomint.Top -= 150

        chGrpKomint.Left = grboxPodr.Left
        chGrpKomint.Visible = False
        lblGrpKomint.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 1


        ' Overrides the earlier vertical shift so the grouping box sits at the same top as the
        ' ordering box, 10 pixels to its right.
        grboxOpt.Top = grboxPodr.Top
        grboxOpt.Left = grboxPodr.Left + grboxPodr.Width + 10

        ' Both radios stay hidden until chPoDivizii or chSoSubAnal shows them.
        optPoDiv.Visible = False
        optPoDok.Visible = False

        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, Prazno, Prazno)

        ' The parallel list is filled only when DajFirParal returned a base array; indexing
        ' FirmiParal with the same counter requires it to have at least as many entries.
        If BaziParal Is Nothing = False Then
            lblFirParal.Visible = True
            lstFirParal.Visible = True
            lstFirParal.Height = 120

            Dim alBaziFirmi As New ArrayList

            Dim Ired As Integer

            lstFirParal.Font = New Font(TekProm.fontTekNum, 9)
            For Ired = 0 To UBound(BaziParal)
                alBaziFirmi.Add(New ArrListBox(FirmiParal(Ired), BaziParal(Ired)))
            Next Ired

            ' Items show getIme and yield getKod as their value.
            With Me.lstFirParal
                .DataSource = alBaziFirmi
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With


        End If

        ' All cost lists start hidden whatever NacrtajEkran placed; chPoDivizii_CheckedChanged is
        ' the only place that shows them.
        lblMstTros.Visible = False
        lstMstTros.Visible = False
        lblVidTros.Visible = False
        lstVidTros.Visible = False
        lbl4VidTros.Visible = False
        lst4VidTros.Visible = False

        lstMstTros.PopolniLista("TrosokMesto")
        lstVidTros.PopolniLista("TrosokVid")
        lst4VidTros.PopolniLista("Trosok4Tip")

        lstMstTros.Height = 100
        lstMstTros.Width = 200
        lstVidTros.Height = 100
        lstVidTros.Width = 200
        lst4VidTros.Height = 100
        lst4VidTros.Width = 200

        ' Runs last so the privilege filter is attached after the account fields exist and are set
        ' up.
        PostaviPrivFilt()

    End Sub
    ''' <summary>
    ''' Returns focus to the first account field of the current mode.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sAnalSint = "A" Then
            Me.ActiveControl = txtKto
        Else
            Me.ActiveControl = txtSKto
        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 625
    End Function

    ''' <summary>
    ''' Starts from default report options and overrides them from the controls, then validates and
    ''' picks one of three report paths.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim dDatNalDo As String
        Dim dDatNalOd As String
        Dim dDatDokOd As String
        Dim dDatDokDo As String
        Dim StaUslovOd As String
        Dim StaUslovDo As String
        Dim Zemeni As DaNe
        Dim sKakovNal As KakovReport
        Dim GrpPM As String
        Dim Podredi As Podreduvanje
        Dim Devizna As DaNe
        Dim SoSubAnal As DaNe

        Dim Realiz As DaNe
        Dim Kupuvac As KupuvacDobavuvac

        Dim OrgEd As String
        Dim Greska As Greski
        Dim DaliKupuv As String
        Dim cBrNal As String
        Dim GodMAORcmdIn As SqlCommand = New SqlCommand
        Dim cStavki As DaNe
        Dim alsGodMAO As String
        Dim lstMstTrosIzbor As String
        Dim lstVidTrosIzbor As String
        Dim lst4VidTrosIzbor As String
        Dim Divizija As DaNe
        Dim brGodMAO As Integer
        Dim imeSp_Rs_Od_Do As String
        Dim AnalKto As BazaAnal

        StaUslovOd = txtKto.Text.Trim

        StaUslovDo = txtKtoDo.Text.Trim

        OrgEd = txtOrgEd.Text.Trim

        ' Default procedure; it is replaced only when the mode is exactly "S".
        imeSp_Rs_Od_Do = "sp_AnalKto_Od_Do"

        Zemeni = DaNe.Da
        sKakovNal = KakovReport.Standarden

        GrpPM = "N"

        Podredi = Podreduvanje.PoDatDok
        Devizna = DaNe.Ne
        SoSubAnal = DaNe.Ne

        Realiz = DaNe.Da

        Kupuvac = KupuvacDobavuvac.Kupuvac

        cStavki = DaNe.Da
        Divizija = DaNe.Ne

        ' Strips single quotes from the checked values and appends a trailing comma when anything
        ' remains, so a returned 'x','y' becomes x,y, for the report.
        alsGodMAO = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici(), "'", ""))
        lstMstTrosIzbor = lstMstTros.DajCekiraniPoNovo
        lstVidTrosIzbor = lstVidTros.DajCekiraniPoNovo
        lst4VidTrosIzbor = lst4VidTros.DajCekiraniPoNovo
        If alsGodMAO.Trim <> "" Then
            alsGodMAO = alsGodMAO & ","
        End If

        ' Only the year part of the picker is passed on as brGodMAO.
        brGodMAO = DatePart(DateInterval.Year, txtGodina.Value)

        ' When filtering by document date the start and end must fall in the same year; otherwise
        ' a message is shown and nothing runs.
        If optPoDatNal.Checked = True Then
            If UnvFunkcii.DaliIstaGodina(txtDatNalOd.Value, txtDatNalDo.Value) = False Then
                Msg.Por("IstaGodina")
                Exit Sub
            End If
        End If

        ' The non-A mode takes its range from the other account fields and sets Zemeni to Ne.
        If sAnalSint <> "A" Then
            StaUslovOd = txtSKto.Text.Trim
            StaUslovDo = txtSKtoDo.Text.Trim
            Zemeni = DaNe.Ne
        End If
        ' Both ends are required; the Validated handlers copy the start into the end, so typing
        ' only the start is enough.
        If StaUslovOd = "" Or StaUslovDo = "" Then
            Msg.Por("VnKto")
            Exit Sub
        End If
        ' The first checked grouping wins; with no grouping checked GrpPM stays "N".
        If optTipBr.Checked = True Then
            GrpPM = "TB"
        ElseIf optTipBrDat.Checked = True Then
            GrpPM = "TBD"
        ElseIf optTipBrKto.Checked = True Then
            GrpPM = "TBK"
        ElseIf optTipBrKtoDat.Checked = True Then
            GrpPM = "TBKD"
        ElseIf optTipBrSintKto.Checked = True Then
            GrpPM = "TBS"
        ElseIf optMesec.Checked = True Then
            GrpPM = "M"
        ElseIf optOrgEd.Checked = True Then
            GrpPM = "O"
        ElseIf optTipNal.Checked = True Then
            GrpPM = "TN"

        ElseIf optPoDiv.Checked = True Then

            GrpPM = "DI"

        End If


        If sAnalSint = "S" Then
            imeSp_Rs_Od_Do = "sp_SintKto_Od_Do"
        End If

        ' Any grouping other than none switches the report kind to PoNalog.
        If optNeGrp.Checked = False Then
            sKakovNal = KakovReport.PoNalog
        End If

        ' The single date range on screen fills either the document pair or the nal pair, and the
        ' other pair is passed as empty strings; the by-document ordering uses the document pair.
        If optPoDatDok.Checked = True OrElse optPoDok.Checked = True Then
            dDatDokOd = Konv.ObjVoStr(txtDatNalOd.Value)
            dDatDokDo = Konv.ObjVoStr(txtDatNalDo.Value)
            dDatNalOd = ""
            dDatNalDo = ""
        ElseIf optPoDatNal.Checked = True Then
            dDatDokOd = ""
            dDatDokDo = ""
            dDatNalOd = Konv.ObjVoStr(txtDatNalOd.Value)
            dDatNalDo = Konv.ObjVoStr(txtDatNalDo.Value)
        End If

        ' Ordering defaults to PoDatDok and changes only for the nal-date or by-document choices.
        If optPoDatNal.Checked = True Then
            Podredi = Podreduvanje.PoDatNal
        ElseIf optPoDok.Checked = True Then
            Podredi = Podreduvanje.PoSifra
        End If

        If chDev.Checked = True Then
            Devizna = DaNe.Da
        End If

        ' With chSoSubAnal checked the grouping box is hidden, and chGrpKomint replaces any GrpPM
        ' with "KOM".
        If chSoSubAnal.Checked = True Then
            SoSubAnal = DaNe.Da
            If chGrpKomint.Checked = True Then
                GrpPM = "KOM"
            End If
        End If

        If chStavki.Checked = False Then
            cStavki = DaNe.Ne
        End If

        ' DaliKupuv stays empty unless txtKto names an existing account; a flag of "D" also flips
        ' Kupuvac to Dobavuvac, and a "D" or "K" flag is what enables the komint branches below.
        DaliKupuv = ""

        If txtKto.Text <> "" Then
            Dim KtoBaza As New BazaAnal
            If KtoBaza.Podigni(txtKto.Text, PodigniOpcii.Postoecki, Greska) Then
                If KtoBaza.DaliKupuv = "D" Then
                    Kupuvac = KupuvacDobavuvac.Dobavuvac
                End If
                DaliKupuv = KtoBaza.DaliKupuv
            End If
        End If

        ' A division choice sets Divizija and drops the parallel base list, matching the handlers
        ' that hide that list when a division is chosen.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            If chPoDivizii.Checked = True OrElse txtDivizija.Text <> "" Then
                Divizija = DaNe.Da
                alsGodMAO = ""
            End If
        End If

        cBrNal = txtBrNal.Text.Trim
        AnalKto = New BazaAnal

        ' With a komint entered in the A mode and a "D" or "K" account, KartKupDob runs without
        ' foreign currency and DevKart with it; note that DevKart takes the document dates before
        ' the nal dates.
        If sAnalSint = "A" AndAlso txtKom.Text.Trim <> "" AndAlso Devizna = DaNe.Ne AndAlso (DaliKupuv = "D" Or DaliKupuv = "K") Then
            IzvFin.KartKupDob(KadeIzv, txtKom.Text, txtOrgEd.Text, txtKto.Text, KupuvacDobavuvac.IKupIDob, _
                              dDatNalOd, dDatNalDo, dDatDokOd, dDatDokDo, DaNe.Ne, txtGOrgEd.Text, Podredi, _
                              "", "", "", DaNe.Ne, DaNe.Ne, "", txtTipNal.Text, txtDivizija.Text, DaNe.Ne, DaNe.Ne)
        ElseIf sAnalSint = "A" AndAlso txtKom.Text.Trim <> "" AndAlso Devizna = DaNe.Da AndAlso (DaliKupuv = "D" Or DaliKupuv = "K") Then
            IzvFin.DevKart(KadeIzv, txtKom.Text, txtOrgEd.Text, txtKto.Text, Kupuvac, _
                           dDatDokOd, dDatDokDo, dDatNalOd, dDatNalDo, DaNe.Ne, DaNe.Ne, DaNe.Ne, txtVal.Text, _
                           "", "", DaNe.Ne, cStavki, "", DaNe.Ne, "N", cBrNal)
        Else
            ' All other cases list the accounts in the range through the stored procedure on the
            ' shared connection cn.
            GodMAORcmdIn.Connection = cn
            GodMAORcmdIn.CommandType = CommandType.StoredProcedure
            GodMAORcmdIn.CommandText = imeSp_Rs_Od_Do

            ' The command object is local, so clearing is only a guard against stale parameters.
            GodMAORcmdIn.Parameters.Clear()

            GodMAORcmdIn.Parameters.Add(New SqlParameter("@Kto_Od", StaUslovOd))

            GodMAORcmdIn.Parameters.Add(New SqlParameter("@Kto_Do", StaUslovDo))

            ' When Konv.TxtVoInt gives 0, @Sifra_OE is sent as DBNull, otherwise as a 16-bit
            ' integer.
            If Konv.TxtVoInt(OrgEd) = 0 Then
                GodMAORcmdIn.Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                GodMAORcmdIn.Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(OrgEd)))
            End If

            ' @Broj_Nal is added only when a number was typed.
            If cBrNal <> "" Then
                GodMAORcmdIn.Parameters.Add(New SqlParameter("@Broj_Nal", _
                            Konv.ObjVoInt(cBrNal)))
            End If


            Dim GodMAOReaderStaa As SqlDataReader
            GodMAOReaderStaa = GodMAORcmdIn.ExecuteReader

            ' ReDim to -1 yields an empty array; each row grows it by one, so with no rows si
            ' stays -1 and the loop below runs zero times.
            Dim si As Integer
            si = -1
            ReDim KoiKonta(si)

            Do While GodMAOReaderStaa.Read = True

                si = si + 1
                ReDim Preserve KoiKonta(si)

                With KoiKonta(si)
                    If sAnalSint = "A" Then
                        .SifraKonto = Convert.ToString(GodMAOReaderStaa("Kto_Anal")).Trim
                        .ImeKonto = Konv.ObjVoStr(GodMAOReaderStaa("ImeAnal")).Trim
                    Else
                        .SifraKonto = Convert.ToString(GodMAOReaderStaa("Kto_Sint")).Trim
                        .ImeKonto = Konv.ObjVoStr(GodMAOReaderStaa("ImeSint")).Trim
                    End If

                End With
            Loop

            ' Closes the reader before the report loop so the connection no longer has an open
            ' reader while the reports run.
            GodMAOReaderStaa.Close()

            Dim VndKonto As Integer

            For VndKonto = 0 To si

                ' An account passes when no filter list is set, when it appears in the allowed
                ' list, or when it is absent from the contra list; items are matched exactly after
                ' splitting on commas, so "100,200" admits code 200.
                If (txtKto.bPrivFiltMozniVr Is Nothing AndAlso txtKto.bPrivFiltKontraMozniVr Is Nothing) _
                   OrElse (txtKto.bPrivFiltMozniVr IsNot Nothing AndAlso _
                           Array.IndexOf(txtKto.bPrivFiltMozniVr.Split(","c), KoiKonta(VndKonto).SifraKonto) >= 0) _
                   OrElse (txtKto.bPrivFiltKontraMozniVr IsNot Nothing AndAlso _
                           Array.IndexOf(txtKto.bPrivFiltKontraMozniVr.Split(","c), KoiKonta(VndKonto).SifraKonto) < 0) Then

                    IzvNal.AnalKartKto(KadeIzv, KoiKonta(VndKonto).SifraKonto, KoiKonta(VndKonto).ImeKonto, _
                                         dDatNalOd, dDatNalDo, dDatDokOd, dDatDokDo, _
                                         txtOrgEd.Text, Zemeni, sKakovNal, GrpPM, _
                                         Podredi, Devizna, SoSubAnal, txtKom.Text.Trim, brGodMAO, cStavki, _
                                         txtTipNal.Text, txtVal.Text, txtDivizija.Text, txtGOrgEd.Text, Divizija, alsGodMAO.Trim, lstMstTrosIzbor, lstVidTrosIzbor, lst4VidTrosIzbor)
                End If

                ' Lets the form process pending messages between accounts so it keeps repainting
                ' during a long range.
                System.Windows.Forms.Application.DoEvents()

            Next VndKonto
        End If

    End Sub

    ''' <summary>
    ''' Keeps the OE and group OE fields mutually exclusive: entering one clears the other.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Copies the start account into the end field so a single account needs only one entry.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        If txtKto.Text.Trim <> "" Then
            txtKtoDo.Text = txtKto.Text.Trim
        End If
    End Sub

    Private Sub txtSKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSKto.Validated
        If txtSKto.Text.Trim <> "" Then
            txtSKtoDo.Text = txtSKto.Text.Trim
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the screen is drawn; NacrtajEkran, DrugoLoad and IzvrsiPrikaz all branch
    ''' on the value stored here.
    ''' </summary>
    Public Overloads Property AnalSint() As String
        Get
            AnalSint = sAnalSint
        End Get
        Set(ByVal sAnalSint1 As String)
            sAnalSint = sAnalSint1
        End Set
    End Property

    ''' <summary>
    ''' chSoSubAnal and chDev exclude each other, since each one clears the other when checked.
    ''' </summary>
    Private Sub chSoSubAnal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSoSubAnal.CheckedChanged
        If chSoSubAnal.Checked = True Then
            grboxOpt.Visible = False
            chDev.Checked = False
            chGrpKomint.Visible = True
            optPoDok.Visible = True
        Else
            chGrpKomint.Visible = False

            grboxOpt.Visible = True
            ' The by-document ordering is about to be hidden, so it falls back to nal-date
            ' ordering instead of staying selected while invisible.
            If optPoDok.Checked = True Then
                optPoDatNal.Checked = True
            End If
            optPoDok.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Checking shows the currency field and clears and hides the group OE field; unchecking clears
    ''' the currency value so it is not passed to the report.
    ''' </summary>
    Private Sub chDev_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDev.CheckedChanged
        If chDev.Checked = True Then
            chSoSubAnal.Checked = False
            txtVal.Visible = True
            lblVal.Visible = True
            lblImeVal.Visible = True
            txtGOrgEd.Text = ""
            lblGOrgEd.Visible = False
            lblGImeOrgEd.Text = ""
            lblGImeOrgEd.Visible = False
            txtGOrgEd.Visible = False
        Else
            lblImeVal.Text = ""
            txtVal.Text = ""
            txtVal.Visible = False
            lblVal.Visible = False
            lblImeVal.Visible = False
            lblGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
            txtGOrgEd.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Checking shows the division grouping and cost lists and hides the parallel base list;
    ''' unchecking resets the grouping to none so GrpPM cannot stay "DI" with its option hidden.
    ''' </summary>
    Private Sub chPoDivizii_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDivizii.CheckedChanged
        If chPoDivizii.Checked = True Then
            optPoDiv.Visible = True
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        Else
            optNeGrp.Checked = True
            optPoDiv.Visible = False
            lblFirParal.Visible = True
            lstFirParal.Visible = True

        End If
        ' Clears the cost list selections when the lists are hidden, so IzvrsiPrikaz does not send
        ' leftover choices.
        If chPoDivizii.Checked = False Then
            lstMstTros.Decekiraj()
            lstVidTros.Decekiraj()
            lst4VidTros.Decekiraj()
        End If

        lblMstTros.Visible = chPoDivizii.Checked
        lstMstTros.Visible = chPoDivizii.Checked
        lblVidTros.Visible = chPoDivizii.Checked
        lstVidTros.Visible = chPoDivizii.Checked
        lbl4VidTros.Visible = chPoDivizii.Checked
        lst4VidTros.Visible = chPoDivizii.Checked
    End Sub

    ''' <summary>
    ''' A division code hides the parallel base list, since IzvrsiPrikaz clears that list's values
    ''' whenever a division is given.
    ''' </summary>
    Private Sub txtDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDivizija.Validated
        If txtDivizija.Text <> "" Then
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        Else
            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Gives both account fields the same PrivFilt object after it has resolved privileges for this
    ''' form and AktMoznost; IzvrsiPrikaz reads the resulting lists from txtKto.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtKto.PrivFiltIme = PrivFilt.IminjaPrivil.Kto_Anal
        txtKtoDo.PrivFiltIme = PrivFilt.IminjaPrivil.Kto_Anal


        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

        txtKto.PrivFiltObjekt = cPrivFilt
        txtKtoDo.PrivFiltObjekt = cPrivFilt
    End Sub

    ''' <summary>
    ''' Recomputes the end date from both dates each time the start date is validated.
    ''' </summary>
    Private Sub txtDatNalOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.Validated
        txtDatNalDo.Value = DatVre.DatumDoIntelGLK(txtDatNalOd.Value, txtDatNalDo.Value)
    End Sub

    ''' <summary>
    ''' Keys for the left menu in display order; the empty strings stay as entries of their own.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-gknal", "", _
                                    "a-preglnalog", _
                                    "a-kartanal", _
                                    "a-kartsint", _
                                    "a-pregl_nalozi", _
                                    "a-brutobilans", "", _
                                    "a-pregtipnal", _
                                    "a-ktoan", _
                                    "h-F8p", _
                                    "h-F12"}

    End Function

End Class
