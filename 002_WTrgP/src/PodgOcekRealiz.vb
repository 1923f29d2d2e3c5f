''' <summary>
''' Builds a two-panel filter screen for a report, sets its defaults, and turns the entered values
''' into arguments for IzvFin.OcekRealiz. The left panel holds book, due-date range, partner range,
''' organisational unit, account, type and option checkboxes. The right panel holds a second txtPat
''' field, a source field and a checklist filled from "Patnici". Checking chPoSkala switches the
''' screen to a single-date mode and shows the scale options. The validation handlers keep a typed
''' txtPat value and checklist ticks from both being in use.
''' </summary>
Public Class PodgOcekRealiz

    Public Sub New(ByVal AktMoznost As String)
        'bez nova instanca
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        '
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        Me.SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01!)
        DodPoleOpisMe("p-kup_dob", 2, lblKniga, txtKniga, lblOpisKniga, 15)
        DodPoleMe("p-datdosp", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("komint", 6, lblKomintOd, txtKomintOd)
        DodPoleMeDesnoTxt(1, 6, lblKomintOd, txtKomintDo)
        ' lblImeKomintOd is passed as both the label and the field, so the row has no input.
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)

        NadoluTekMe(0.1!)

        DodPoleMe("prazen", 10, lblPoKomint, chPoKomint)
        DodPoleMe("prazen", 10, lblPoSkala, chPoSkala)
        DodPoleMe("prazen", 14, lblSkala1, optSkala1)
        DodPoleMe("prazen", 14, lblSkala2, optSkala2)
        DodPoleMe("prazen", 10, lblPoIOS, chPoIOS)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01!)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleMe("p-po_izbor", 10, lblLstPat, lstPat)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtKniga

        chSite.CheckState = CheckState.Unchecked
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        ' Start date defaults to PrvDatumGod of the current time; chPoSkala_Checked restores this
        ' same value when the scale mode is turned off.
        txtOd.Value = PrvDatumGod(Now())

        chPoKomint.Text = resTek.GetStrRob("p-po_komint")
        lblImeKomintOd.Left = lblKomintOd.Left
        ' Mid keeps at most the first 22 characters of the resource text.
        lblOpisKniga.Text = Mid(resTek.GetStrRob("p-lblTipKom"), 1, 22)

        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        lstPat.Height = 120
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

        chPoSkala.Text = resTek.GetStrRob("m-ocek_priliv_skala")
        chPoSkala.Width += 100
        optSkala1.Text = "15, 30, 60, 90, 120"
        optSkala2.Text = "1, 2, 3, 4, 5"
        optSkala1.Checked = True
        ' The scale options and chPoIOS stay hidden until chPoSkala is checked; chPoSkala_Checked
        ' ties their visibility to it.
        optSkala1.Visible = False
        optSkala2.Visible = False
        optSkala1.Font = New System.Drawing.Font(fontTekLat, 9)
        optSkala2.Font = New System.Drawing.Font(fontTekLat, 9)
        optSkala1.Left += 15
        optSkala2.Left += 15
        chPoIOS.Visible = False
        chPoIOS.Left += 15
        chPoIOS.Text = resTek.GetStrRob("p-po_ios")
        lblPoIOS.SendToBack()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtKniga
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Height comes from ZgolemenaVisina(2).
        TocnaVisina = ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim pocDat, KrajDat, zborPat As String, slog As Boolean = True
        Dim poKomint As DaNe = DaNe.Ne, poSkala As DaNe = DaNe.Ne
        zborPat = txtPat.Text
        Dim ReportT As KakovReport = KakovReport.PoPodelba1

        ' A range wider than 20 days outside scale mode needs confirmation from
        ' Norrelor("PovOd20"); for example 1 to 31 January is 30 days, and a False answer aborts
        ' without running the report.
        If DateDiff(DateInterval.Day, txtOd.Value, txtDo.Value) > 20 And Not chPoSkala.Checked Then
            If Not Norrelor("PovOd20", DaNe.Da) Then
                Exit Sub
            End If
        End If

        ' When chSite is checked, both dates go out as empty strings instead of the picker values.
        If Not chSite.Checked Then
            pocDat = Convert.ToString(txtOd.Value)
            KrajDat = Convert.ToString(txtDo.Value)
        Else
            pocDat = ""
            KrajDat = ""
        End If
        If chPoKomint.Checked = slog Then
            poKomint = DaNe.Da
        End If
        If chPoSkala.Checked = slog Then
            poSkala = DaNe.Da
            ' In scale mode only the start date is rebuilt through ObjVoStr; KrajDat keeps
            ' whatever the chSite branch set.
            pocDat = ObjVoStr(txtOd.Value)
        End If
        If lstPat.DaliECekirano = slog Then
            ' Ticked checklist entries replace the typed txtPat value.
            zborPat = lstPat.DajCekiraniPoNovo
        End If
        If optSkala2.Checked = slog Then
            ' PoPodelba1 stays the default unless the second scale option is selected.
            ReportT = KakovReport.PoPodelba2
        End If

        ' Most text filters are trimmed, but txtIstTek and txtTipKup are passed as typed.
        IzvFin.OcekRealiz(KadeIzv, txtOrgEd.Text.Trim, txtKomintOd.Text.Trim, txtKomintDo.Text.Trim, _
            pocDat, KrajDat, txtKto.Text.Trim, txtKniga.Text.Trim, poKomint, zborPat, txtIstTek.Text, poSkala, ReportT, _
            chPoIOS.Checked, txtTipKup.Text)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Changing either date clears chSite, so the edited range is the one sent.
        chSite.Checked = False
    End Sub

    Private Sub txtKomintDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomintDo.Validated
        ' A non-blank upper partner code is normalised by SrediSifra with width 6.
        If txtKomintDo.Text.Trim <> "" Then txtKomintDo.Text = SrediSifra(txtKomintDo.Text.Trim, 6)
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            ' A typed txtPat value clears the checklist ticks; lstPat_Validated does the reverse.
            lstPat.Decekiraj()
        End If
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        If lstPat.DaliECekirano = True Then
            txtPat.Text = ""
        End If
    End Sub

    Private Sub chPoSkala_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoSkala.CheckedChanged
        If chPoSkala.Checked Then
            ' Setting txtOd.Value here raises txtOd_ValueChanged whenever the value changes, which
            ' unchecks chSite.
            lblOd.Text = resTek.GetStrRob("datum-na-presm")
            chSite.Visible = False
            txtDo.Visible = False
            txtOd.Value = Date.Today
        Else
            lblOd.Text = resTek.GetStrRob("p-datdosp")
            chSite.Visible = True
            txtDo.Visible = True
            txtOd.Value = PrvDatumGod(Now())
        End If
        optSkala1.Visible = chPoSkala.Checked
        optSkala2.Visible = chPoSkala.Checked
        chPoIOS.Visible = chPoSkala.Checked
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' The menu keys start with an empty entry.
        DefMeniLevo = {"", "a-kartkup", "a-specifkup", _
                       "a-analfindok", "a-pregkomint"}
    End Function
End Class
