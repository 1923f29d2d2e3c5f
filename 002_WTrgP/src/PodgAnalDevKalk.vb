''' <summary>
''' A filter form for the AnalDevKalk report. NacrtajEkran lays out a left panel (document type and
''' number range, date range, client) and a right panel (organisational unit, unit group or list,
''' order type and number range, article range, account). DrugoLoad then sets captions and defaults
''' and hides the article range. IzvrsiPrikaz reads every control into arguments for
''' IzvMater.AnalDevKalk. Event handlers keep the inputs consistent: editing a date unchecks chSite,
''' and a single unit and a unit group exclude each other. When TekParam.DM5 is "D", the detailed
''' option is forced on and hidden, and btnEkran starts checked.
''' </summary>
Public Class PodgAnalDevKalk
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "AnalDevKalk"
    End Function

    ''' <summary>
    ''' IzvrsiPrikaz reads the dates only while chSite is unchecked, so editing either bound
    ''' unchecks it to make the new range take effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' The single unit and the unit group exclude each other: a non-blank entry in one clears the
    ''' other. This matches IzvrsiPrikaz, where a single unit takes precedence over a group.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim() <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim() <> "" Then txtGOrgEd.Text = ""
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("prazen", 10, lblArtikli, chArtikli)
        NadoluTekMe(1)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)

        DodPoleMe("prazen", 10, lblDetalna, chDetalna)
        ' With DM5 = "D", the detailed option is checked and then hidden, so the user cannot turn
        ' it off.
        If TekParam.DM5 = "D" Then
            chDetalna.Checked = True
            chDetalna.Visible = False
        End If
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroup(grboxOE, pnlDesen, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 15, lblLstOE, lstOrgEd)
        NadoluTekMe(1.6)
        ZavrsiGroup(400)
        NovGroup(grboxNalog, pnlDesen, "prazen")
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-brnal", 6, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleOpisMe("p-komint_dob", 6, lblKto, txtKto, lblImeKto, 10)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        chSite.Text = resTek.GetStrRob("p-check")
        ' Only the lower date bound gets a default, taken from PrvDatumGod applied to the current
        ' time.
        txtOd.Value = PrvDatumGod(Now)
        ' Places chDatVnes in the same column as txtDo, next to chSite.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60

        chArtikli.Text = resTek.GetStrRob("p-po_art")

        ' The article range starts hidden. chArtikli_CheckedChanged shows it again when article
        ' filtering is switched on.
        lblArt.Visible = False
        lblArtDo.Visible = False
        lblImeArt.Visible = False
        lblImeArtDo.Visible = False
        txtArtOd.Visible = False
        txtArtDo.Visible = False
        chDetalna.Text = resTek.GetStrRob("p-detalno")
        If TekParam.DM5 = "D" Then btnEkran.Checked = True

        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Puts focus on the document type field, both after load and after each confirmation.
    ''' </summary>
    Private Sub DefKontrola()
        Me.ActiveControl = txtTipDok
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTipDok.Name = "tTipDok"
        txtTipNal.Name = "tTipNal"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        chArtikli.Name = "cArtikli"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKto.Name = "tKto"
        chDetalna.Name = "cDetalna"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        If txtTipDok.Text.Trim() = "" Then lblImeTipDok.Text = ""
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text.Trim() = "" Then lblImeKomint.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim ckzdr As Boolean = True
        Dim OdDat As String, DoDat As String
        Dim TipDatPres As DaNe
        Dim GrOED As String = "D"
        Dim Art As DaNe = DaNe.Ne
        Dim sOrgEd As String, nOrgEd As String
        Dim Detalna As DaNe = DaNe.Ne
        Dim Greska As Greski

        ' GrOED is "D" by default and becomes "V" when chDatVnes is checked. The value is passed
        ' to the report unchanged.
        If chDatVnes.Checked = ckzdr Then GrOED = "V"
        If chArtikli.Checked = ckzdr Then Art = DaNe.Da
        If chDetalna.Checked = ckzdr Then Detalna = DaNe.Da

        ' If chSite is checked, OdDat and DoDat are never assigned and reach the report as
        ' Nothing.
        If chSite.CheckState = CheckState.Unchecked Then

            OdDat = Convert.ToString(txtOd.Value)
            DoDat = Convert.ToString(txtDo.Value)

        End If

        ' Unit selection is chosen in this order. A typed single unit goes into nOrgEd with an
        ' empty sOrgEd. Otherwise a typed group is loaded and its unit string goes into sOrgEd.
        ' Otherwise sOrgEd comes from the checked items in lstOrgEd.
        If txtOrgEd.Text.Trim() <> "" Then
            nOrgEd = txtOrgEd.Text.Trim()
            sOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim() <> "" AndAlso txtOrgEd.Text.Trim() = "" Then

            Dim GrupaOrg As New BazaGrOrg

            ' If the group cannot be loaded as an existing record, sOrgEd stays Nothing while
            ' nOrgEd is still set to "".
            If GrupaOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = True Then
                sOrgEd = GrupaOrg.DajNizaOrgEd
            End If

            nOrgEd = ""
        Else
            nOrgEd = ""
            sOrgEd = lstOrgEd.DajCekiraniPoNovo()
        End If

        ' Text filters are trimmed before passing. The article bounds are sent even while hidden,
        ' and Art tells the report whether to apply them.
        Call IzvMater.AnalDevKalk(KadeIzv, txtTipNal.Text.Trim(), txtTipDok.Text.Trim(), nOrgEd, sOrgEd, txtBrNalOd.Text.Trim(), _
                                    txtBrNalDo.Text.Trim(), txtBrDokOd.Text.Trim(), txtBrDokDo.Text.Trim(), OdDat, DoDat, GrOED, _
                                        txtKomint.Text.Trim(), Art, txtArtOd.Text.Trim(), txtArtDo.Text.Trim(), txtKto.Text.Trim(), Detalna)

    End Sub

    ''' <summary>
    ''' Shows or hides all six article-range controls together, so they always match the checkbox
    ''' state.
    ''' </summary>
    Private Sub chArtikli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chArtikli.CheckedChanged
        If chArtikli.Checked = True Then
            lblArt.Visible = True
            lblArtDo.Visible = True
            lblImeArt.Visible = True
            lblImeArtDo.Visible = True
            txtArtOd.Visible = True
            txtArtDo.Visible = True
        Else
            lblArt.Visible = False
            lblArtDo.Visible = False
            lblImeArt.Visible = False
            lblImeArtDo.Visible = False
            txtArtOd.Visible = False
            txtArtDo.Visible = False
        End If
    End Sub
End Class
