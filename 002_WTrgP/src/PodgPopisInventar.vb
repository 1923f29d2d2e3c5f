' Builds and runs one of three inventory reports, chosen by the mode string in sKojIzv, which is
' set through KojIzv: "P" gives a list review, "B" a turnover/cash report, and any other value an
' analytics report. The title, internal name, screen layout, left menu and dispatch all read
' sKojIzv, so it must hold the intended mode before they run. NacrtajEkran adds the fields for the
' mode, DrugoLoad fills in defaults, and IzvrsiPrikaz turns the controls into arguments for
' IzvPopis or IzvFin. Event handlers keep the dates and the "all" checkbox consistent, keep the
' unit and group fields exclusive, and show the traveller fields only for unlisted items.
Partial Class PodgPopisInventar

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ' A mode other than "P" or "B", including an unset one, gets the analytics title.
        If sKojIzv = "P" Then
            ImeIzvestaj = "PREGLED NA POPISNA LISTA - INVENTAR"
        ElseIf sKojIzv = "B" Then
            ImeIzvestaj = "IZVE[TAJ ZA PROMET/BLAGAJNA"
        Else
            ImeIzvestaj = "ANALITIKA NA POPISI - INVENTAR"
        End If
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The user name and the mode both go into the name, so each user and mode pair gets its
        ' own name, e.g. mode "A" gives user & "APopInventar".
        Return modPrv.ImeNaUserot & sKojIzv & "PopInventar"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-spec_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)

        ' Only mode B gets the standard/short choice; IzvrsiPrikaz turns it into the report form
        ' passed to IzvFin.
        If sKojIzv = "B" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-standard", optStandard)
            DodPoleRadio("p-skraten", optSkraten)
            ZavrsiGroupRadio(190)
        End If

        NovBezGroup()

        If Not sKojIzv = "B" Then
            NadoluTekMe(0.01F)
        End If

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' The group field exists only in mode B; the Validated handlers clear whichever of the
        ' unit and group fields was not just entered.
        If sKojIzv = "B" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        If sKojIzv = "A" Then
            DodPoleOpisMe("m-kupuvac", 6, lblKup, txtKupuvac, lblImeKup, 10)
            DodPoleOpisMe("m-imetipprodm", 6, lblTipProdMest, txtTipProdMest, lblTipImeProdMest, 10)
            DodPoleOpisMe("m-patnik", 6, lblPatnik, txtPatnik, lblImePatnik, 10)
        End If

        ' Mode P has no date range or "all" checkbox, and its report call takes no dates.
        If sKojIzv <> "P" Then
            DodPoleMe("m-datnal", 8, lblDatOd, txtDatOd)
            DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
            DodPoleMe("prazen", 20, lblch, chSite)
        End If

        DodPoleMe("broj", 5, lblBrOd, txtBrOd)
        ' Only analytics mode takes an upper number bound; the other modes pass just txtBrOd.
        If sKojIzv = "A" Then DodPoleMeDesnoTxt(1, 5, lblBrOd, txtBrDo)

        ZavrsiNovBezGroup()

        ' The listed/unlisted/all choice exists only in analytics mode, and only that mode's call
        ' uses the resulting flags.
        If sKojIzv = "A" Then
            NovGroupRadio(grboxIzvestaj, pnlLev, "p-prik")
            DodPoleRadio("popisani", optPopisani)
            DodPoleRadio("nepopisani", optNepopisani)
            DodPoleRadio("site", optSite)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd
        ' In mode B both dates start at the same DatVre.PrvDatumGod(Now) value.
        txtDatOd.Value = DatVre.PrvDatumGod(Now)
        Me.chSite.Text = resTek.GetStrRob("p-check")
        If sKojIzv = "B" Then
            Me.lblBrOd.Text = resTek.GetStrRob("sema")
            txtDatDo.Value = DatVre.PrvDatumGod(Now)
        End If
        ' These options are checked even when their group is not laid out, so the defaults in
        ' IzvrsiPrikaz stay predictable in every mode.
        optStandard.Checked = True
        Me.chPrikSite.Text = resTek.GetStrRob("prik-site")
        Me.chStavki.Text = resTek.GetStrRob("p-stavki")
        optPopisani.Checked = True
        ' Traveller fields start hidden; only selecting optNepopisani shows them.
        txtPatnik.Visible = False
        lblPatnik.Visible = False
        lblImePatnik.Visible = False
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        Me.txtBrOd.Name = "tBrOd"
        Me.txtBrDo.Name = "tBrDo"

        optStandard.Name = "oStandard"
        optSkraten.Name = "oSkraten"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' When chSite is checked the dates are never assigned and stay Nothing, so the report gets
        ' no date bounds.
        Dim DatumOd As String, DatumDo As String
        Dim SoDetali As Boolean = True
        Dim Oblik As KakovReport = KakovReport.Standarden
        Dim Site As DaNe = DaNe.Ne
        Dim Nepopisani As DaNe = DaNe.Ne
        Dim Popisani As DaNe = DaNe.Ne

        If Not chSite.Checked Then
            DatumOd = CStr(txtDatOd.Value)
            DatumDo = CStr(txtDatDo.Value)
        End If

        ' SoDetali is True, so this only tests whether the short option is checked.
        If optSkraten.Checked = SoDetali Then
            Oblik = KakovReport.Skraten
        End If
        ' The three options share one group, so at most one of these flags becomes Da.
        If optSite.Checked = True Then
            Site = DaNe.Da
        End If
        If optPopisani.Checked = True Then
            Popisani = DaNe.Da
        End If
        If optNepopisani.Checked = True Then
            Nepopisani = DaNe.Da
        End If

        ' P passes only the unit and number, B adds the group, dates and form, and any other mode
        ' passes the full filter set with a fixed Da.
        If sKojIzv = "P" Then
            IzvPopis.PregPopInventar(KadeIzv, txtOrgEd.Text, txtBrOd.Text)
        ElseIf sKojIzv = "B" Then
            IzvFin.IzvPromBlag(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatumOd, DatumDo, txtBrOd.Text, Oblik)
        Else
            IzvPopis.AnalPopInventar(KadeIzv, txtOrgEd.Text, DatumOd, DatumDo, txtBrOd.Text, txtBrDo.Text, DaNe.Da, Site, Popisani, Nepopisani, txtKupuvac.Text, txtTipProdMest.Text, txtPatnik.Text)
        End If


    End Sub


    ''' <summary>
    ''' Picking a date clears "all", so a chosen range is used rather than ignored.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Clearing the other field means the report gets a unit or a group, not both, once the fields
    ''' have been validated.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Not txtOrgEd.Text = "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text = "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Clearing the text as the fields are hidden keeps a stale traveller value out of
    ''' AnalPopInventar.
    ''' </summary>
    Private Sub optSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSite.CheckedChanged
        If optSite.Checked = True Then
            txtPatnik.Text = ""
            txtPatnik.Visible = False
            lblPatnik.Visible = False
            lblImePatnik.Visible = False
        End If
    End Sub

    Private Sub optPopisani_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPopisani.CheckedChanged
        If optPopisani.Checked = True Then
            txtPatnik.Text = ""
            txtPatnik.Visible = False
            lblPatnik.Visible = False
            lblImePatnik.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Showing the fields keeps any text already in them.
    ''' </summary>
    Private Sub optNepopisani_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNepopisani.CheckedChanged
        If optNepopisani.Checked = True Then
            txtPatnik.Visible = True
            lblPatnik.Visible = True
            lblImePatnik.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Report mode, "P", "B" or another value; every override above branches on it.
    ''' </summary>
    Private sKojIzv As String
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Modes other than B get this fixed menu list; B gets Nothing.
        If sKojIzv <> "B" Then Return New String() {"", "a-blan_pop_lista", "a-popis", "a-lpopis", "a-rpopis", "a-zpopis", "a-opopis", "a-genpop", "a-od-scanpal", "a-popL_inventar", "a-popA_inventar"}
        Return Nothing
    End Function

End Class
