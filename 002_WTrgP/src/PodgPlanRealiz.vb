''' <summary>
''' Collects the parameters for a report of plan realisation over periods and passes them to
''' IzvPlan.PlanMesProd. NacrtajEkran lays out a monthly tab (MojTabOsnoven), a weekly tab
''' (MojTabPrv), and a right-hand panel of article, organisational-unit, client and sort filters
''' that both tabs share. DrugoLoad then fills the lists and sets the default dates. IzvrsiPrikaz
''' reads whichever tab its Focus call succeeds on, turns the period choice into a length and a
''' count, works out the date range, and picks one source of organisational units. The Validated and
''' CheckedChanged handlers keep competing inputs exclusive: a single unit, a unit group or checked
''' list items, and buyer type against top-10.
''' </summary>
Public Class PodgPlanRealiz

#Region "Kontruktor"
    ''' <summary>
    ''' Passes an empty first argument and AktMoznost to the base form before the designer
    ''' components are built.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#End Region

#Region "Naslov i Funkcii"

    Protected Overrides Function ImeIzvestaj() As String
        Return "REALIZACIJA NA PLAN PO PERIODI"
    End Function

#End Region

#Region " NacrtajEkran"

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Read once when the form is created; DrugoLoad uses it to decide whether the breakdown box
    ''' starts checked.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma

    Private lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' Single organisational unit for realisation; it competes with txtGOrgEd and lstOrgEd, and
    ''' IzvrsiPrikaz gives it first priority.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblPOrgEd, lblPImeOrgEd As New Label
    Private WithEvents txtPOrgEd As New TugaSifra("OrgEd", 6, lblPImeOrgEd, Nothing)

    Private lblPOrgEd2, lblPImeOrgEd2 As New Label
    Private WithEvents txtPOrgEd2 As New TugaSifra("OrgEd", 6, lblPImeOrgEd2, Nothing)

    Private lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Organisational-unit group; IzvrsiPrikaz expands it through BazaGrOrg only when txtOrgEd is
    ''' empty.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private grboxOrgEd As New GroupBox

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok" _
                        , 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 360)

        NovTabEden("p-mesecen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovBezGroup()

        ' Plan unit for the monthly tab; IzvrsiPrikaz sends it as GrupPlan only when that tab is
        ' used.
        DodPoleOpisMe("p-orged_plan", 6, lblPOrgEd, txtPOrgEd, lblPImeOrgEd, 10)

        ' dodadeno na 11.04.2010
        DodPoleMe("p-mes_god", 7, lblGodina, txtGodina)
        ' txtGodina2 sits to the right of txtGodina and marks the last month of the range;
        ' DrugoLoad makes both pickers show month and year only.
        DodPoleMeDesnoTxt(1, 7, lblGodina, txtGodina2)

        DodPoleMe("prazen", 10, lblDod, lblDod)
        ' The position chosen in lstPeriod, not its text, decides the period length and count in
        ' IzvrsiPrikaz.
        DodPoleMe("p-period", 6, lblperiod, lstPeriod)
        NadoluTekMe(0.3)

        ZavrsiNovBezGroup()

        ' Choice between 4 and 5 periods; IzvrsiPrikaz reads it only for the first period entry,
        ' and lstPeriod_Validated hides it otherwise.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-br_periodi")

        DodPoleRadio("prazen", opt4)
        DodPoleRadio("prazen", opt5)
        opt4.Checked = True

        ZavrsiGroupRadio(190)

        ' + dodadeno na 29.07.2008
        NovGroupRadio(grboxOpt2, MojTabOsnoven, "p-prik")

        DodPoleRadio("p-kolicina", optKolic)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrandKolic)
        optKolic.Checked = True
        ZavrsiGroupRadio(190)
        ' ---dodadeno na 29.07.2008

        ' 25.9.2007
        NovBezGroup()
        DodPoleMe("p-ime_plan", 8, lblImePlan, txtImePlan)

        ZavrsiNovBezGroup()


        NovTabEden("p-nedelen", MojTabPrv, MojTabCel)

        NovContainer(MojTabPrv)

        NovBezGroup()

        ' 122007
        DodPoleMe("prazen", 13, lblTipKup, chTipKup)
        ' ---122007

        DodPoleMe("prazen", 13, lblTop10, chTop10)

        ' Weekly-tab counterpart of txtPOrgEd, sent as GrupPlan when the weekly tab is used.
        DodPoleOpisMe("p-orged_plan", 6, lblPOrgEd2, txtPOrgEd2, lblPImeOrgEd2, 10)

        ' Week start and end; the ValueChanged handlers keep them six days apart, and IzvrsiPrikaz
        ' refuses any other gap.
        DodPoleMe("datum", 8, lblNedOd, txtNedOd)
        DodPoleMeDesnoTxt(1, 8, lblNedOd, txtNedDo)

        ' beleska za sporedba so baznata
        DodPoleMe("p-ime_plan", 8, lblImePlan2, txtImePlan2)

        ZavrsiNovBezGroup()
        ' Everything added from here goes on the right panel and applies to both tabs.
        NovContainer(pnlDesen)

        NovGroup(grboxArt, "meni-art")
        DodPoleOpis("od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)

        ZavrsiGroup(390)

        NovGroup(grboxOrgEd, "p-realiz")

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(3)

        ZavrsiGroup(390)

        NovBezGroup()
        ' The buyer-type field is hidden in DrugoLoad and shown only while chTipKup is checked.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeTipKup, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("prazen", 13, lblRazbij, chRazbij)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        ' The cursor starts in the monthly plan-unit field when focusing the monthly tab succeeds,
        ' otherwise in the weekly one.
        If MojTabOsnoven.Focus = True Then
            Me.ActiveControl = txtPOrgEd
        Else : Me.ActiveControl = txtPOrgEd2
        End If

        chRazbij.Text = resTek.GetStrRob("p-razbij")

        ' The breakdown box starts checked only for this firm code.
        If KojaFirma = "MIA" Then
            chRazbij.Checked = True
        End If

        chTipKup.Text = resTek.GetStrRob("p-po_tipkup")
        chTop10.Text = resTek.GetStrRob("p-top10")

        lblTipKup.Visible = False
        txtTipKup.Visible = False
        lblImeTipKup.Visible = False

        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        ' 11.04.2010
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "MM/yyyy"
        txtGodina.ShowUpDown = True
        ' Both month pickers start at the same date, so by default the range covers a single
        ' month.
        txtGodina.Value = DatVre.PrvDatumGod(Now)

        txtGodina2.Format = DateTimePickerFormat.Custom
        txtGodina2.CustomFormat = "MM/yyyy"
        txtGodina2.ShowUpDown = True
        txtGodina2.Value = DatVre.PrvDatumGod(Now)
        opt4.Text = "4"
        opt5.Text = "5"


        ' Item order matters: IzvrsiPrikaz maps positions 0, 1 and 2 to these lengths.
        lstPeriod.Items.Add("7")
        lstPeriod.Items.Add("10")
        lstPeriod.Items.Add("15")
        lstPeriod.Height = lstPeriod.Height + 10

        txtNedOd.Value = DatVre.PrvDatumGod(Now)
        ' Starts with a six-day span, the only span IzvrsiPrikaz accepts.
        txtNedDo.Value = DateAdd(DateInterval.Day, 6, txtNedOd.Value)

        PopolniLstPodr()
        lstPodr.Height = lstPodr.Height + 5
        UnvFunkcii.PostaviDefSifBrand(txtBrand)

    End Sub

#End Region

#Region " Metodi "

    ''' <summary>
    ''' Fills the sort list with three captioned entries that share one code, so IzvrsiPrikaz tells
    ''' them apart by position: 0 sorts by value, 1 by code, 2 by name.
    ''' </summary>
    Private Sub PopolniLstPodr()
        Dim lstPo As New ArrayList


        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With lstPo
            .Add(New ArrListBox(resTek.GetStrRob("priv-vnes"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), ""))
        End With

        With lstPodr
            .DataSource = lstPo
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' After confirmation, focus is restored by the same rule as in DrugoLoad.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If MojTabOsnoven.Focus = True Then
            Me.ActiveControl = txtPOrgEd
        Else : Me.ActiveControl = txtPOrgEd2
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim OdKolkuMes As String = "4"
        Dim OdGod As String = ""
        Dim DoGod As String = ""
        Dim Broj As String = "7"
        Dim Dena As Integer = 31
        Dim Ned As Decimal
        Dim PorNa As DaNe = DaNe.Ne
        Dim GrupPlan As String = ""
        Dim Pecat As DaNe = DaNe.Da
        Dim PoTipKup As DaNe = DaNe.Ne
        Dim PoTop10 As DaNe = DaNe.Ne
        Dim NazivPlan As String = ""
        Dim PodredAtrib As PodreduvanjeKomerc
        Dim GreskaPod As Greski

        Dim PrikaziGo As PrikaziSto = PrikaziSto.Kolicina

        ' Checked list items win: clearing both code fields here makes the source chain below fall
        ' through to lstOrgEd.DajCekirani.
        If Me.lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If

        Dim KojPod As Integer
        ' The item at TopIndex is selected and then mapped to a sort order by its position.
        KojPod = Me.lstPodr.TopIndex()
        Me.lstPodr.SetSelected(KojPod, True)

        If lstPodr.TopIndex = 0 Then
            PodredAtrib = PodreduvanjeKomerc.PoVrednost
        ElseIf lstPodr.TopIndex = 1 Then
            PodredAtrib = PodreduvanjeKomerc.PoSifra
        ElseIf lstPodr.TopIndex = 2 Then
            PodredAtrib = PodreduvanjeKomerc.PoIme
        End If

        If Me.MojTabOsnoven.Focus = True Then

            ' ovde e za mesecna tabela
            If lstPeriod.TopIndex = 0 Then
                If opt5.Checked = True Then
                    OdKolkuMes = "5"
                End If

            ElseIf lstPeriod.TopIndex = 1 Then
                OdKolkuMes = "3"
                Broj = "10"
            Else
                Broj = "15"
                OdKolkuMes = "2"
            End If

            OdGod = txtGodina.Value.ToString


            ' 24.1.2011
            If txtGodina.Value = txtGodina2.Value Then
                Dena = System.DateTime.DaysInMonth(txtGodina.Value.Year, txtGodina.Value.Month) - 1
                DoGod = txtGodina.Value.AddDays(Dena).ToString
            Else : Dena = System.DateTime.DaysInMonth(txtGodina2.Value.Year, txtGodina2.Value.Month) - 1
                DoGod = txtGodina2.Value.AddDays(Dena).ToString
            End If

            NazivPlan = txtImePlan.Text.Trim
            GrupPlan = txtPOrgEd.Text.Trim
        Else

            ' ovde e za ned tabela

            Ned = DateDiff(DateInterval.Day, txtNedOd.Value, txtNedDo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            If Ned <> 6 Then
                Msg.Por("IstaNedela")
                Exit Sub
            End If
            OdGod = txtNedOd.Value.ToString
            DoGod = txtNedDo.Value.ToString
            ' The weekly report always uses 7-day periods with a count of 4, whatever the monthly
            ' controls hold.
            OdKolkuMes = "4"
            Broj = "7"

            ' The handlers keep chTipKup and chTop10 exclusive; if both were checked, top-10 would
            ' win because it is tested second. With neither checked, PorNa is set instead.
            If chTipKup.Checked = True Then
                PoTipKup = DaNe.Da
                PoTop10 = DaNe.Ne
                PorNa = DaNe.Ne
            End If

            If chTop10.Checked = True Then
                PoTipKup = DaNe.Ne
                PoTop10 = DaNe.Da
                PorNa = DaNe.Ne
            End If

            If chTipKup.Checked = False And chTop10.Checked = False Then
                'ako ne e cekirano nitu eden
                PorNa = DaNe.Da

            End If

            NazivPlan = txtImePlan2.Text.Trim
            GrupPlan = txtPOrgEd2.Text.Trim


        End If


        ' Pecat starts as Da and becomes Ne only when the breakdown box is cleared.
        If chRazbij.Checked = False Then
            Pecat = DaNe.Ne

        End If

        ' Brand output replaces the default quantity output.
        If Me.optBrandKolic.Checked = True Then
            PrikaziGo = PrikaziSto.SSU
        End If


        Dim txtBrPla As String = ""

        ' Unit sources in priority order: the single unit, then the group expanded by BazaGrOrg,
        ' then the checked list items. If the group cannot be loaded, txtBrPla stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            txtBrPla = txtOrgEd.Text.Trim


        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text = "" Then
            With New BazaGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaPod) = True Then
                    txtBrPla = .DajNizaOrgEd
                End If
            End With

        Else : txtBrPla = lstOrgEd.DajCekirani

        End If

        ' Every text filter is passed trimmed; the remaining arguments carry the period, sort,
        ' buyer-type, top-10, plan and output choices gathered above.
        IzvPlan.PlanMesProd(KadeIzv, OdGod, DoGod, txtBrPla, _
                txtPodg.Text.Trim, txtGr.Text.Trim, txtKom.Text.Trim, txtBrand.Text.Trim, _
                Pecat, txtArtOd.Text.Trim, txtArtDo.Text.Trim, _
                Broj, OdKolkuMes, PorNa, NazivPlan, PodredAtrib, PoTipKup, txtTipKup.Text.Trim, PoTop10, GrupPlan, PrikaziGo)

    End Sub

#End Region

#Region " Controls "

    Private lblArtOd, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)

    Private lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private grboxArt As New GroupBox

#End Region

#Region " Asimilacija od kontrolite "

    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrand, lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblRazbij As New Label
    Private chRazbij As New OpstCheckBox
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, True, Nothing)
    Private lblTipKup, lblImeTipKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeTipKup, True, Nothing)
    Private lblcTipKup As New Label
    Private WithEvents chTipKup As New OpstCheckBox
    Private lblTop10 As New Label
    Private WithEvents chTop10 As New OpstCheckBox

#End Region

#Region " Opt za period "

    Private opt4, opt5 As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private lblGodina As New Label

    Private WithEvents txtGodina As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtGodina2 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

#End Region

#Region " Ned tab "
    Private lblNedOd, lblNedDo As New Label
    Private WithEvents txtNedOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtNedDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblperiod As New Label
    Private WithEvents lstPeriod As New OpstListBox
    Private lblDod As New Label
    Private lblImePlan As New Label
    Private txtImePlan As New OpstTextBox
    Private lblImePlan2 As New Label
    Private txtImePlan2 As New OpstTextBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
#End Region

    Private WithEvents optKolic, optBrandKolic As New OpstRadioButton
    Private grboxOpt2 As New GroupBox

#Region " ValueChanged "

    ''' <summary>
    ''' Entering a single unit clears the group and unchecks the list, so only one unit source
    ''' remains.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            Me.lstOrgEd.Decekiraj()
        End If
    End Sub


    ''' <summary>
    ''' Mirrors txtOrgEd_Validated: a group code clears the single unit and unchecks the list.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            Me.lstOrgEd.Decekiraj()
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim str() As String = {"", "a-kasa", _
                                           "a-anal_kasovi", "a-blag_izv", _
                                           "a-kasa_primi", _
                                           "h-F8p", "h-F11", "h-F12"}
        Return str
    End Function


    ''' <summary>
    ''' The 4/5 option group is shown only for the first period entry, the only case in which
    ''' IzvrsiPrikaz reads opt5.
    ''' </summary>
    Private Sub lstPeriod_Validated(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles lstPeriod.Validated
        If lstPeriod.TopIndex = 0 Then
            grboxOpt.Visible = True
        Else : grboxOpt.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When checked, shows the buyer-type field and clears chTop10; when unchecked, empties and
    ''' hides the field so a stale code is not sent.
    ''' </summary>
    Private Sub chTipKup_CheckedChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles chTipKup.CheckedChanged
        If chTipKup.Checked = True Then
            lblTipKup.Visible = True
            txtTipKup.Visible = True
            lblImeTipKup.Visible = True

            chTop10.Checked = False
        Else
            txtTipKup.Text = ""
            lblTipKup.Visible = False
            txtTipKup.Visible = False
            lblImeTipKup.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Checking top-10 clears buyer type, which in turn hides and empties the buyer-type field.
    ''' </summary>
    Private Sub chTop10_CheckedChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles chTop10.CheckedChanged
        If chTop10.Checked = True Then
            chTipKup.Checked = False
        End If
    End Sub


    ''' <summary>
    ''' Each handler's assignment triggers the other, which writes back the date it started from, so
    ''' the end stays six days after the start.
    ''' </summary>
    Private Sub txtNedOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNedOd.ValueChanged
        txtNedDo.Value = DateAdd(DateInterval.Day, 6, txtNedOd.Value)
    End Sub

    Private Sub txtNedDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNedDo.ValueChanged
        txtNedOd.Value = DateAdd(DateInterval.Day, -6, txtNedDo.Value)
    End Sub

#End Region


End Class
