' Builds and runs a parameter form for several related reports, where the variant held in sKojRep
' (set through KojRep) decides which fields NacrtajEkran lays out, which defaults DrugoLoad fills
' in and which report routine IzvrsiPrikaz calls. Defaults come from TekParam once, when the form
' is created. For the "Fisc" variant, a single unit, a unit group or a checked list of units can
' each pick the organisational units. The Validated handlers clear the other two sources when one
' is used, and IzvrsiPrikaz still applies a fixed order of precedence. The CheckedChanged handlers
' show or hide grouping and display options so that only combinations the report call can take
' stay reachable.
Partial Public Class PodgAnalRabNal
    Inherits podgOpst

    ''' <summary>
    ''' Used by txtVlIz and txtFakt to show input errors; NacrtajEkran attaches it to the form
    ''' before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Set only in NacrtajEkran: True when the firm parameter is "VIOLA" and the variant is "Fisc",
    ''' in which case the cash-state checkbox replaces the register fields and the left group boxes
    ''' are not built.
    ''' </summary>
    Private ViolaE As Boolean
    ''' <summary>
    ''' Read once when the form is created; for every variant except "Fisc", DrugoLoad copies this
    ''' and DefProizOrgProizv into txtOrgEd and txtPOrgEd.
    ''' </summary>
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    ''' <summary>
    ''' When this parameter is "D", chProdVrat and chSporAMD are never placed on the form, and every
    ''' handler skips changing chSporAMD.
    ''' </summary>
    Private PrFiscPromKompl As String = TekParam.ZemiStr("prfiscprom_kompl")

    Private lblOrgEd As Label = New System.Windows.Forms.Label()
    Private lblImeOrgEd As Label = New System.Windows.Forms.Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblPOrgEd As Label = New System.Windows.Forms.Label()
    Private lblPImeOrgEd As Label = New System.Windows.Forms.Label()
    Private WithEvents txtPOrgEd As New TugaSifra("OrgEd", 6, lblPImeOrgEd, Nothing)
    Private lblGOrgEd As Label = New System.Windows.Forms.Label()
    Private lblGImeOrgEd As Label = New System.Windows.Forms.Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As Label = New System.Windows.Forms.Label()
    Private WithEvents lstOrgEd As New OpstChkListBox()
    Private lblOd As Label = New System.Windows.Forms.Label()
    Private lblDo As Label = New System.Windows.Forms.Label()
    Private lblCh As Label = New System.Windows.Forms.Label()
    ''' <summary>
    ''' Editing either date unchecks chSite through txtOd_ValueChanged, so IzvrsiPrikaz then passes
    ''' the typed range.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As OpstCheckBox = New OpstCheckBox()
    Private lblBrNalOd As Label = New System.Windows.Forms.Label()
    Private lblBrNalDo As Label = New System.Windows.Forms.Label()
    Private WithEvents txtBrNalOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtBrNalDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblBrKasa As Label = New System.Windows.Forms.Label()
    Private WithEvents txtBrKasa As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblKomint As Label = New System.Windows.Forms.Label()
    Private lblImeKomint As Label = New System.Windows.Forms.Label()
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblKomintDo As Label = New System.Windows.Forms.Label()
    Private lblImeKomintDo As Label = New System.Windows.Forms.Label()
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
    Private lblVlIz As Label = New System.Windows.Forms.Label()
    Private WithEvents txtVlIz As New StrTextBox(1, "VI", False, GreskaProv)
    Private lblOpisVlIz As Label = New System.Windows.Forms.Label()
    Private lblTipDok As Label = New System.Windows.Forms.Label()
    Private lblImeTipDok As Label = New System.Windows.Forms.Label()
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblStavki As Label = New System.Windows.Forms.Label()
    Private WithEvents chStavki As New OpstCheckBox()
    Private lblProdVrat As Label = New System.Windows.Forms.Label()
    Private WithEvents chProdVrat As New OpstCheckBox()
    Private lblSostKasa As Label = New System.Windows.Forms.Label()
    Private WithEvents chSostKasa As New OpstCheckBox()
    Private lblPoNacin As Label = New System.Windows.Forms.Label()
    Private WithEvents chPoNacin As New OpstCheckBox()
    Private lblSporAMD As Label = New System.Windows.Forms.Label()
    Private WithEvents chSporAMD As New OpstCheckBox()
    Private lblFakt As Label = New System.Windows.Forms.Label()
    Private lblOpisFakt As Label = New System.Windows.Forms.Label()
    Private WithEvents txtFakt As New StrTextBox(1, "ZSO", False, GreskaProv)
    Private WithEvents optOrgEd As New OpstRadioButton()
    Private WithEvents optDatDok As New OpstRadioButton()
    Private WithEvents optMesDn As New OpstRadioButton()
    Private grboxOpt As GroupBox = New GroupBox()
    Private WithEvents optFiscProm As New OpstRadioButton()
    Private WithEvents optAMD As New OpstRadioButton()
    Private grboxAMD As GroupBox = New GroupBox()
    Private lblDenovi As Label = New System.Windows.Forms.Label()
    ''' <summary>
    ''' Filled by PopolniDenovi with seven day names; IzvrsiPrikaz reads its position, not a bound
    ''' value, to derive IP1Priem.
    ''' </summary>
    Private WithEvents lstDenovi As New OpstListBox()
    Private WithEvents chStandard As New OpstCheckBox()
    Private WithEvents chRazloz As New OpstCheckBox()
    Private grboxRabNalozi As GroupBox = New GroupBox()
    Private grboxKomint As GroupBox = New GroupBox()

    Private lblSifra_Prj As Label = New System.Windows.Forms.Label()
    Private lblImePrj As Label = New System.Windows.Forms.Label()
    Private WithEvents txtSifra_Prj As New TugaSifra("Proekt", 6, lblImePrj, Nothing)

    ''' <summary>
    ''' Variant code compared against "A", "P", "PRepro", "Fisc" and "PRN"; NacrtajEkran, DrugoLoad,
    ''' IzvrsiPrikaz and DefMeniLevo all branch on it, so it must hold the intended value before
    ''' they run.
    ''' </summary>
    Private sKojRep As String

    Private lblRab As Label = New System.Windows.Forms.Label()
    Private lblImeRab As Label = New System.Windows.Forms.Label()
    Private WithEvents txtRab As New TugaSifra("Rabotnik", 4, lblImeRab, Nothing, True)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        Me.InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Attaching the provider here gives its error icons a container before the StrTextBox
        ' fields that report to it are added.
        Greskaprov.ContainerControl = Me
        
        OpstiPodatociForma("meni-anal_fin_dok", 550, _
                            TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Any other firm, or any other variant, leaves ViolaE False, which keeps the register
        ' fields and the group boxes below.
        If TekParam.KojaFirma = "VIOLA" AndAlso sKojRep = "Fisc" Then
            ViolaE = True
        Else
            ViolaE = False
        End If

        ' The left panel holds one ungrouped block of filters. The org unit field is always
        ' present, and each variant adds its own fields: document type for "PRepro", unit group
        ' for "Fisc", production unit for "P".
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        If sKojRep = "PRepro" Then
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        ElseIf sKojRep = "Fisc" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If

        If sKojRep = "P" Then
            DodPoleOpisMe("p-orged_proiz", 6, lblPOrgEd, txtPOrgEd, lblPImeOrgEd, 10)
        End If

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblCh, chSite)

        ' Every variant except "Fisc" gets the document-number range; "Fisc" gets either the
        ' cash-state checkbox (ViolaE) or the register number, plus the sales/returns checkbox
        ' unless PrFiscPromKompl is "D".
        If sKojRep <> "Fisc" Then
            DodPoleMe("m-brnal", 6, lblBrNalOd, txtBrNalOd)
            DodPoleMeDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
        ElseIf ViolaE = True Then
            NadoluTekMe(1)
            DodPoleMe("prazen", 20, lblSostKasa, chSostKasa)
            chSostKasa.Text = resTek.GetStrRob("sost_na_kasa")
        Else
            DodPoleMe("m-brkasa", 5, lblBrKasa, txtBrKasa)
            If PrFiscPromKompl <> "D" Then
                DodPoleMe("prazen", 20, lblProdVrat, chProdVrat)
            End If
        End If

        If sKojRep = "PRepro" Then
            DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        End If

        ZavrsiNovBezGroup()

        ' Variant "A" gets a customer range, the two work-order kind checkboxes, and the fields
        ' whose values go straight into IzvFin.AnalRabNal. "Fisc" gets the ordering radio group
        ' and the display group, whose selections IzvrsiPrikaz turns into Podred and PAMD.
        If Not ViolaE Then
            If sKojRep = "A" Then
                NovGroup(grboxKomint, pnlLev, "komint")
                DodPoleOpis("od", 6, lblKomint, txtKomint, lblImeKomint, 10)
                DodPoleOpis("do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
                ZavrsiGroup(380)

                NovGroupCheckBox(grboxRabNalozi, pnlLev, "prazen")
                DodPoleCheckBox("p-standardni", chStandard)
                DodPoleCheckBox("p-razlozuvanje", chRazloz)
                ZavrsiGroupCheckBox(190)

                NovBezGroup()

                ' The project field is added only when the ProektRabN parameter is "D"; otherwise
                ' txtSifra_Prj stays empty and AnalRabNal receives an empty project code.
                DodPoleOpisMe("p-rab_nalozi", 2, lblFakt, txtFakt, lblOpisFakt, 15)
                DodPoleMe("prazen", 15, lblStavki, chStavki)
                DodPoleOpisMe("servis", 4, lblRab, txtRab, lblImeRab, 10)

                If TekParam.ProektRabN = "D" Then
                    DodPoleOpisMe("proekt", 6, lblSifra_Prj, txtSifra_Prj, lblImePrj, 10)
                End If
                ZavrsiNovBezGroup()

            ElseIf sKojRep = "Fisc" Then
                NovGroupRadio(grboxOpt, pnlLev, "p-podr")
                DodPoleRadio("p-OE", optOrgEd)
                DodPoleRadio("m-datdok", optDatDok)
                DodPoleRadio("p-mes_dnevno", optMesDn)
                ZavrsiGroupRadio(190)

                NovGroupRadio(grboxAMD, pnlLev, "p-prik")
                DodPoleCheckBox("nacin-plak", chPoNacin)
                If PrFiscPromKompl <> "D" Then
                    DodPoleCheckBox("p-spor_so_AMD", chSporAMD)
                End If
                DodPoleRadio("p-fiskprom", optFiscProm)
                DodPoleRadio("meni-anal_mat_dok", optAMD)
                ZavrsiGroupRadio(190)
            End If
        End If

        NovContainer(pnlDesen)

        ' Only "Fisc" uses the right panel, for the checked list of units and the day list that
        ' optMesDn_CheckedChanged later reveals.
        If sKojRep = "Fisc" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)

            NadoluTekMe(1.6)
            DodPoleMe("p-prvden_ned", 10, lblDenovi, lstDenovi)

            ZavrsiNovBezGroup()
        End If
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the org unit field because it is the first filter in every variant's
        ' layout.
        Me.ActiveControl = txtOrgEd

        ' A restricted unit is written into the field and locked, and the group and list sources
        ' are hidden, so IzvrsiPrikaz always takes the single-unit path for it.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
            txtGOrgEd.Visible = False
            lblGOrgEd.Visible = False
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
        End If

        chSite.Text = resTek.GetStrRob("p-check")

        If sKojRep = "P" Then
            ' The "P" variant reuses lblOd and lblOrgEd with different captions, and "Fisc" reuses
            ' lblOd, because the same date and unit fields serve all the variants.
            lblOd.Text = resTek.GetStrRob("m-datnal")
            lblOrgEd.Text = resTek.GetStrRob("p-orged_tros")
        ElseIf sKojRep = "Fisc" Then
            lblOd.Text = resTek.GetStrRob("datum")
        End If

        ' The start date takes its value from DatVre.PrvDatumGod applied to the current time; the
        ' end date is left at its default.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lblOpisVlIz.Text = resTek.GetStrRob("p-lblVI")
        ' The direction defaults to "V"; IzvrsiPrikaz treats only "I" as Izlez, so any other text
        ' is taken as Vlez.
        txtVlIz.Text = "V"
        If sKojRep = "PRepro" Then
            lblBrNalOd.Text = resTek.GetStrRob("m-brdok")
        End If

        chStavki.Text = resTek.GetStrRob("p-stavki")
        chStavki.Checked = True

        lblOpisFakt.Text = resTek.GetStrRob("p-soz")
        ' "O" is the starting work-order kind passed to AnalRabNal as txtFakt.Text.
        txtFakt.Text = "O"

        ' The day list starts hidden and is shown only while optMesDn is checked.
        lstDenovi.Height += 5
        lblDenovi.Visible = False
        lstDenovi.Visible = False


        chStandard.Checked = True

        ' The unit list is filled for every variant but is laid out only for "Fisc".
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60

        chProdVrat.Text = resTek.GetStrRob("p-izv_prodvrat")
        ' "Fisc" starts with ordering by unit, fiscal display, and payment-method breakdown on.
        ' The display radios stay hidden until monthly/daily ordering is picked, so PAMD keeps its
        ' "F" default unless that mode is chosen.
        If sKojRep = "Fisc" Then
            optOrgEd.Checked = True
            optFiscProm.Checked = True
            optFiscProm.Visible = False
            optAMD.Visible = False
            Call PopolniDenovi()
            chPoNacin.Checked = True
            If TekParam.KojaFirma = "VIOLA" Then
                ' For the VIOLA firm the screen output option is preselected.
                btnEkran.Checked = True
            End If
        Else
            ' Other reports start from the default cost and production units read from parameters
            ' when the form was created, except a restricted unit, which stays as set above.
            If Zemi.OgraniciSamoNaOrgedIzv = "" Then
                txtOrgEd.Text = DefProizOrgTrosok.ToString
            End If
            txtPOrgEd.Text = DefProizOrgProizv.ToString
        End If


    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the org unit field, matching the starting focus set in DrugoLoad.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Adds a factor of 2.6 to the form height through the base helper, making room for the
        ' extra fields and groups.
        Return ZgolemenaVisina(2.6)

    End Function

    ''' <summary>
    ''' Binds the seven day names to lstDenovi. Each entry has an empty code, so the only usable
    ''' information is the row position, which IzvrsiPrikaz reads as TopIndex.
    ''' </summary>
    Private Sub PopolniDenovi()
        
        Dim olDen As New ArrayList()
        lstDenovi.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        With olDen
            .Add(New arrListBox(resTek.GetStrRob("m-ponedelnik"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-vtornik"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-sreda"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-cetvrtok"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-petok"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-sabota"), ""))
            .Add(New arrListBox(resTek.GetStrRob("m-nedela"), ""))

        End With

        With lstDenovi
            ' The list binds to getIme for display and getKod for value; with all codes empty,
            ' SelectedValue does not separate the days.
            .DataSource = olDen
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Err holds True, so each "= Err" comparison in this method means "is True" or "is
        ' checked".
        Dim Err As Boolean = True
        Dim Od As String = ""
        Dim Do1 As String = ""

        Dim sOrgEd As String
        Dim sNizaOrged As String = ""
        Dim IP1Priem As Integer
        Dim Podred As Podreduvanje = Podreduvanje.PoDatum
        Dim PAMD As String
        Dim PPoNac As DaNe
        Dim Smer As VlezIzlez = VlezIzlez.Vlez
        Dim Stavki As DaNe = DaNe.Da
        Dim Standardni As String = "S"
        Dim GreskaPod As Greski

        ' Defaults sent to the fiscal report unless the "Fisc" block overrides them: IP1Priem 1,
        ' PAMD "F", payment-method breakdown on, no unit and no unit list.
        IP1Priem = 1
        PAMD = "F"
        PPoNac = DaNe.Da

        sOrgEd = ""

        If txtVlIz.Text = "I" Then
            Smer = VlezIzlez.Izlez
        End If

        If chStavki.Checked = False Then
            Stavki = DaNe.Ne
        End If

        ' Standardni is "D" when only chStandard is checked and "N" when only chRazloz is checked.
        ' With both or neither checked it stays "S"; for example, both checked gives "S".
        If chStandard.Checked = Err And chRazloz.Checked = False Then
            Standardni = "D"
        ElseIf chStandard.Checked = False And chRazloz.Checked = Err Then
            Standardni = "N"
        End If

        ' With chSite checked, Od and Do1 stay empty strings and the dates are not passed to the
        ' report call.
        If chSite.CheckState = CheckState.Unchecked Then
            Od = Convert.ToString(txtOd.Value)
            Do1 = Convert.ToString(txtDo.Value)
        End If


        If sKojRep = "Fisc" Then
            ' optOrgEd gives PoLokacija and optMesDn gives PoDatDok, while optDatDok leaves the
            ' PoDatum default.
            If optOrgEd.Checked = Err Then
                Podred = Podreduvanje.PoLokacija
            ElseIf optMesDn.Checked = Err Then
                Podred = Podreduvanje.PoDatDok
            End If

            ' The unit source follows a fixed precedence: a typed unit wins, then a unit group,
            ' then the checked list items; with none of these set, both sOrgEd and sNizaOrged go
            ' out empty.
            If txtOrgEd.Text <> "" Then
                sOrgEd = txtOrgEd.Text.Trim
                sNizaOrged = ""
            ElseIf txtGOrgEd.Text <> "" Then
                Dim BGrOrg As New BazaGrOrg()
                With BGrOrg
                    ' The group's unit list is used only when Podigni returns True for an existing
                    ' group; otherwise sNizaOrged stays empty and the report runs without a unit
                    ' filter.
                    If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaPod) = Err Then
                        sNizaOrged = .DajNizaOrgEd
                    End If
                End With
                sOrgEd = ""
            Else
                sOrgEd = ""
                If lstOrgEd.DaliECekirano = Err Then
                    sNizaOrged = lstOrgEd.DajCekirani
                Else
                    sNizaOrged = ""
                End If

            End If

            ' Derives IP1Priem from the list's top visible row: rows 0 to 5 give 2 to 7, for
            ' example 0 gives 2. Row 6 keeps the default 1.
            If lstDenovi.TopIndex <> 6 Then
                IP1Priem = lstDenovi.TopIndex + 2
            End If

            ' PAMD is "A" when the material-documents display is chosen. A checked chSporAMD then
            ' overrides it with "Z", because that test runs second; for example, both set gives
            ' "Z".
            If optAMD.Checked = Err Then
                PAMD = "A"
            End If

            If chSporAMD.Checked = Err Then
                PAMD = "Z"
            End If

            If chPoNacin.Checked = False Then
                PPoNac = DaNe.Ne
            End If

        End If

        ' Variant "A" goes to AnalRabNal with its own fields, and it does not use the Fisc-only
        ' values computed above.
        If sKojRep = "A" Then
            IzvFin.AnalRabNal(KadeIzv, _
                              txtOrgEd.Text.Trim(), _
                              Od, _
                              Do1, _
                              txtBrNalOd.Text.Trim(), _
                              txtBrNalDo.Text.Trim(), _
                              Me.txtKomint.Text.Trim, _
                              Me.txtKomintDo.Text.Trim, _
                              Me.txtFakt.Text, _
                              Stavki, _
                              Standardni, _
                              txtRab.Text, _
                              txtSifra_Prj.Text)

        ElseIf sKojRep = "PRepro" Then
            ' "PRepro" passes the document type, unit, number range, dates and direction; the
            ' typed unit text goes through untrimmed.
            IzvMater.PregPotrReproMat(KadeIzv, _
                                      txtTipDok.Text, _
                                      txtOrgEd.Text, _
                                      txtBrNalOd.Text, _
                                      txtBrNalDo.Text, _
                                      Od, _
                                      Do1, _
                                      Smer)
        ElseIf chProdVrat.Checked = False Then
            IzvFin.PrFiscProm(KadeIzv, _
                              sOrgEd, _
                              sNizaOrged, _
                              Od, _
                              Do1, _
                              Podred, _
                              IP1Priem, _
                              PAMD, _
                              PPoNac, chSostKasa.Checked)
        Else
            ' The sales/returns report takes only the single unit, the dates and the register
            ' number, so any unit list built from a group or the checklist is not used here.
            IzvFin.prFiscPrdVrat(KadeIzv, sOrgEd, Od, Do1, txtBrKasa.Text)

        End If

    End Sub

    ''' <summary>
    ''' Shared by both date fields, so changing either date switches to the explicit range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub


    ''' <summary>
    ''' In "Fisc", a typed unit clears the group and the checklist, keeping one unit source visible
    ''' to the user.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If sKojRep = "Fisc" AndAlso txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub


    ''' <summary>
    ''' Mirror of txtOrgEd_Validated: a chosen group clears the single unit and the checklist.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If sKojRep = "Fisc" AndAlso txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Checking any list item clears both typed sources, so the checklist path in IzvrsiPrikaz is
    ''' not masked by a leftover unit.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If sKojRep = "Fisc" AndAlso lstOrgEd.DaliECekirano = True Then
            txtGOrgEd.Text = ""
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Monthly/daily ordering shows the day list and the fiscal/material display radios, and turns
    ''' off and hides the payment-method and AMD comparison options. Leaving it restores
    ''' optFiscProm, which resets PAMD to "F". Re-checking chPoNacin fires chPoNacin_CheckedChanged,
    ''' which shows chSporAMD again.
    ''' </summary>
    Private Sub optMesDn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMesDn.CheckedChanged
        Dim Err As Boolean = True
        If optMesDn.Checked = Err Then
            lblDenovi.Visible = True
            lstDenovi.Visible = True
            optFiscProm.Visible = True
            optAMD.Visible = True
            chPoNacin.Checked = False
            chPoNacin.Visible = False
            If PrFiscPromKompl <> "D" Then
                chSporAMD.Checked = False
                chSporAMD.Visible = False
            End If
        Else
            lblDenovi.Visible = False
            lstDenovi.Visible = False
            optFiscProm.Checked = True
            optFiscProm.Visible = False
            optAMD.Visible = False
            chPoNacin.Visible = True
            chPoNacin.Checked = True
            If PrFiscPromKompl <> "D" Then
                chSporAMD.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The sales/returns report takes no ordering, display or group options, so they are hidden
    ''' while chProdVrat is checked.
    ''' </summary>
    Private Sub chProdVrat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chProdVrat.CheckedChanged
        Dim Err As Boolean = True
        If chProdVrat.Checked = Err Then
            grboxOpt.Visible = False
            grboxAMD.Visible = False
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
        Else
            grboxOpt.Visible = True
            grboxAMD.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The AMD comparison is offered only while the payment-method breakdown is on. Unchecking the
    ''' breakdown also unchecks chSporAMD, so PAMD "Z" is only ever sent together with PPoNac Da.
    ''' </summary>
    Private Sub chPoNacin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoNacin.CheckedChanged
        Dim Err As Boolean = True
        If PrFiscPromKompl <> "D" Then
            If chPoNacin.Checked = Err Then
                chSporAMD.Visible = True
            Else
                chSporAMD.Checked = False
                chSporAMD.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the variant code that the layout, defaults, report dispatch and left menu all read.
    ''' </summary>
    Public Property KojRep() As String
        Get
            Return sKojRep
        End Get
        Set(ByVal Value As String)
            sKojRep = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the left menu keys: "PRN" gets the longer list, which includes a "-" entry, and any
    ''' other variant, even an unset one, gets the short list starting with an empty key.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeniF() As String
        Dim sMeniP() As String

        If sKojRep <> "PRN" Then
            sMeniP = New String() { _
                                       "", _
                                       "a-ispfakt", _
                                       "a-kalk", _
                                       "a-analmatdok", _
                                       "a-napl"}
            Return sMeniP

        Else
            sMeniF = New String() { _
                                         "a-otv-rabnal", _
                                         "a-treb-proiz", _
                                         "a-priem-proiz", _
                                         "a-anal_rabnal", _
                                         "a-pec_rabnal", _
                                         "a-potr_sur", _
                                         "-", _
                                         "a-sostav", _
                                         "a-pr_sostav", _
                                         "a-semi_fix"}
        End If
        Return sMeniF
    End Function


End Class
