''' <summary>
''' Report parameter form with two layouts chosen by the KojIzv string. When it is empty, the form
''' collects two org-unit codes, buyer, supplier and a date range, and runs IzvMater.PregledOrc.
''' Otherwise it collects supplier, tax, price type, article range, org unit or group and an
''' optional comparison period, and runs IzvMater.PromPerAktArtikli. NacrtajEkran builds the
''' controls, DrugoLoad fills in defaults, and IzvrsiPrikaz turns the control state into DaNe flags
''' and date strings. Drawing, focus and the report call all branch on sKojIzv, so it must hold its
''' final value before the screen is drawn.
''' </summary>
Public Class PodgPreglOrc

    Inherits PodgOpst

    ''' <summary>
    ''' KojIzv is not set here, so sKojIzv starts as Nothing, which compares equal to "" and selects
    ''' the first layout until the property is assigned.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)

        ' The radio groups exist only in the first layout; in the second they keep the defaults
        ' from DrugoLoad and their values are not passed to PromPerAktArtikli.
        If sKojIzv = "" Then
            NovGroupRadio(grboxRadio, pnlLev, "prazen")
            DodPoleRadio("qwe", optNaGolemo)
            DodPoleRadio("qwe", optNaMalo)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxOpt, pnlLev, "m-razlceni")
            DodPoleRadio("p-proc_ponab", optNabavna)
            DodPoleRadio("p-proc_poprod", optProdazna)
            ZavrsiGroupRadio(190)
        End If

        NovBezGroup()

        NadoluTekMe(0.01)
        If sKojIzv = "" Then
            DodPoleOpisMe("p-orged_golemo", 6, lblGOrgEd1, txtGOrgEd1, lblGImeOrgEd1, 10)
            DodPoleOpisMe("p-orged_malo", 6, lblGOrgEd2, txtGOrgEd2, lblGImeOrgEd2, 10)
            DodPoleOpisMe("m-kupuvac", 6, lblKupuv, txtKupuv, lblImeKupuv, 10)
            DodPoleOpisMe("m-dobavuvac", 6, lblDobav, txtDobav, lblImeDobav, 10)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            ' chSite appears only in the first layout; when checked, IzvrsiPrikaz leaves both
            ' dates as Nothing.
            DodPoleMe("prazen", 15, lblCh, chSite)
        Else
            DodPoleMe("prazen", 15, lblZbPoArt, chZbPoArt)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleOpisMe("m-dobavuvac", 6, lblDobav, txtDobav, lblImeDobav, 10)
            DodPoleMe("prazen", 10, lblDanok, chDanok)
            DodPoleOpisMe("m-tippercen", 4, lblSifra_TipC, txtTipPerCen, lblImeTipPerCen, 20)
            DodPoleMe("prazen", 10, lblSporediSoPeriod, chSporediSoPeriod)
            DodPoleMe("m-datsporedba", 8, lblDatSporedbaOd, txtDatSporedbaOd)
            DodPoleMeDesnoTxt(1, 8, lblDatSporedbaOd, txtDatSporedbaDo)

            ' Extra vertical gap separates the comparison-period block from the article and org
            ' filters.
            NadoluTekMe(0.3)
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpisMe("m-oe", 6, lblOrged, txtOrged, lblImeOrged, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGrOrg, txtGrOrg, lblImeGrOrg, 10)

        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()

        ' Focus goes to the first input of whichever layout was drawn; NaknPoPotv repeats the same
        ' choice after confirmation.
        If sKojIzv = "" Then
            Me.ActiveControl = txtGOrgEd1
        Else
            Me.ActiveControl = txtOd
        End If

        chSite.Text = resTek.GetStrRob("p-check")

        ' Both start dates come from DatVre.PrvDatumGod(Now); the end dates keep the control
        ' defaults. Assigning txtOd.Value can raise ValueChanged, which unchecks chSite.
        txtDatSporedbaOd.Value = DatVre.PrvDatumGod(Now)

        txtOd.Value = DatVre.PrvDatumGod(Now)
        optNaGolemo.Text = resTek.GetStrRob("p-na_golemo")
        optNaMalo.Text = resTek.GetStrRob("p-na_malo")
        ' "MAG" is only a fallback, replaced by TekParam.DefGrOrg when that is non-empty.
        txtGOrgEd1.Text = "MAG"
        txtGOrgEd2.Text = "AKTP"
        optNaGolemo.Checked = True
        If TekParam.DefGrOrg <> "" Then
            txtGOrgEd1.Text = TekParam.DefGrOrg
        End If
        optProdazna.Checked = True
        chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chSporediSoPeriod.Width = 200
        ' Setting Checked to False when it is already False raises no CheckedChanged, so the
        ' comparison fields are hidden explicitly on the next line.
        chSporediSoPeriod.Checked = False
        chSporediSoPeriod.Text = resTek.GetStrRob("m-sporedisoperiod")

        VidliviDetaliSporedba(False)
        If sKojIzv <> "" Then
            btnEkran.Checked = True
        End If

        chZbPoArt.Text = resTek.GetStrRob("p-zbirno")

    End Sub


    Protected Overrides Sub NaknPoPotv()

        If sKojIzv = "" Then
            Me.ActiveControl = txtGOrgEd1
        Else
            Me.ActiveControl = txtOd
        End If


    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Const RazmakHVisina As Single = 2.2

        Return ZgolemenaVisina(RazmakHVisina)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim datDo, datOd, datDoc, datOdc As String
        Dim DaliMaloProd, DaliNabPont As DaNe
        Dim DaliSoDanok, DaliZbPoArt As DaNe

        ' Flags start at fixed defaults and only flip from the controls; e.g. optNaMalo,
        ' optNabavna and chDanok unchecked give DaliMaloProd=Ne, DaliNabPont=Ne, DaliSoDanok=Ne.
        DaliMaloProd = DaNe.Da
        DaliNabPont = DaNe.Ne
        DaliSoDanok = DaNe.Da
        DaliZbPoArt = DaNe.Ne

        If optNaMalo.Checked = True Then
            DaliMaloProd = DaNe.Ne
        End If
        If optProdazna.Checked = True Then
            DaliNabPont = DaNe.Da
        End If
        If chDanok.Checked = False Then
            DaliSoDanok = DaNe.Ne
        End If
        If chZbPoArt.Checked = True Then
            DaliZbPoArt = DaNe.Da
        End If

        ' With chSite checked, datOd and datDo remain Nothing and are passed that way.
        If chSite.Checked = False Then

            datOd = System.Convert.ToString(txtOd.Value)
            datDo = System.Convert.ToString(txtDo.Value)

        End If

        ' Comparison dates are always converted and passed; the report receives
        ' chSporediSoPeriod.Checked separately to decide whether they apply.
        datOdc = System.Convert.ToString(txtDatSporedbaOd.Value)
        datDoc = System.Convert.ToString(txtDatSporedbaDo.Value)

        If sKojIzv = "" Then

            IzvMater.PregledOrc(KadeIzv, datOd, datDo, txtKupuv.Text.Trim, txtDobav.Text.Trim, txtGOrgEd1.Text.Trim, txtGOrgEd2.Text.Trim, DaliMaloProd, DaliNabPont)

        Else

            ' If both org unit and org group are filled, the org unit is cleared so only the group
            ' filter reaches the report.
            If txtOrged.Text <> String.Empty And txtGrOrg.Text <> String.Empty Then
                txtOrged.Text = String.Empty
                lblImeOrged.Text = String.Empty
            End If

            IzvMater.PromPerAktArtikli(KadeIzv, datOd, datDo, txtDobav.Text, DaliSoDanok, DaliZbPoArt, txtTipPerCen.Text.Trim, chSporediSoPeriod.Checked, datOdc, datDoc, txtArtOd.Text, txtArtDo.Text, txtOrged.Text, txtGrOrg.Text)

        End If

    End Sub


    ''' <summary>
    ''' Editing either date unchecks chSite, so a changed range is used instead of being ignored.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        chSite.Checked = False

    End Sub


    Private Sub chSporediSoPeriod_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSporediSoPeriod.CheckedChanged

        If chSporediSoPeriod.Checked = True Then
            VidliviDetaliSporedba(True)
        Else
            VidliviDetaliSporedba(False)

        End If

    End Sub

    Private Sub VidliviDetaliSporedba(ByVal DaliPrikazi As Boolean)

        If DaliPrikazi = True Then
            lblDatSporedbaOd.Visible = True
            txtDatSporedbaOd.Visible = True
            txtDatSporedbaDo.Visible = True
        Else
            lblDatSporedbaOd.Visible = False
            txtDatSporedbaOd.Visible = False
            txtDatSporedbaDo.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Empty (or Nothing) selects the PregledOrc layout; any other value selects the
    ''' PromPerAktArtikli layout.
    ''' </summary>
    Private sKojIzv As String

    Public Property KojIzv() As String
        Get

            Return sKojIzv

        End Get
        Set(ByVal Prm As String)

            sKojIzv = Prm

        End Set
    End Property


    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"", "a-promcen", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", _
                "a-analmatdok", "a-ispfakt", "a-kalk"}

    End Function


    ''' <summary>
    ''' Entering an org unit clears the org group; txtGrOrg_Validated does the reverse, so the last
    ''' one validated wins.
    ''' </summary>
    Private Sub txtOrged_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrged.Validated

        If txtOrged.Text <> String.Empty Then
            txtGrOrg.Text = String.Empty
            lblImeGrOrg.Text = String.Empty
        End If

    End Sub


    Private Sub txtGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrg.Validated

        If txtGrOrg.Text <> String.Empty Then
            txtOrged.Text = String.Empty
            lblImeOrged.Text = String.Empty
        End If

    End Sub

End Class
