' Collects the filters for a report of realised price differences on outgoing documents and passes
' them to IzvMater.ORCpoDok. NacrtajEkran lays out the fields and radio options, DrugoLoad fills
' in defaults, and IzvrsiPrikaz reads the controls, works out the organisational scope and report
' layout, and makes the call. Changing a date picker clears its "all" check box so that its range
' gets used. The org unit and org group fields blank each other on validation, so normally only
' one scope is filled.
Partial Public Class PodgORCPoDok
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "OSTVARENA RAZLIKA NA CENI PO IZLEZNI DOKUMENTI"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo reuses lblOd, so the "to" box has no label of its own and shares the "from"
        ' field's label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        ZavrsiNovBezGroup()
        NovGroupRadio(grboxOpcii, pnlLev, "p-prik")
        DodPoleRadio("p-po_art", optArtikli)
        DodPoleRadio("meni-cena", optCeni)
        NadoluTekMe(0.5)
        DodPoleRadio("p-po_dok", optDokum)
        NadoluTekMe(0.5)
        DodPoleRadio("m-zbirno", optSumarno)

        ZavrsiGroupRadio(220)




        NovContainer(pnlDesen)
        NovGroup(grboxPodr, "prazen")


        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        ZavrsiGroup(400)

        NovGroup(grboxDesnoDrugo, "prazen")
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        ZavrsiGroup(400)

        DefContainer()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)
        ' This must stay after the date assignments above. Setting txtDatNalOd.Value fires its
        ' ValueChanged handler, which unchecks chSite1 whenever the value actually changes. The
        ' txtOd assignment likewise leaves chSite unchecked.
        chSite1.CheckState = CheckState.Checked
        optArtikli.Checked = True
        ' Priority is the default org unit, then the default org group, and otherwise org unit
        ' "1".
        If Not TekParam.DefOrg = "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf Not TekParam.DefGrOrg = "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        ' Always True. It is only used as the value the Boolean results below are compared
        ' against.
        Dim IzborCeni As Boolean = True

        Dim DatOdNal As String
        Dim DatDoNal As String

        Dim DatOdDok As String
        Dim DatDoDok As String


        Dim Zo As String
        Dim PoKoja As KakovReport
        Dim ImeKomint As String = ""


        ' When the box is checked, the date variables are never assigned and reach ORCpoDok as
        ' Nothing. The txtOd/txtDo range feeds the DatOdNal/DatDoNal arguments, and the
        ' txtDatNalOd/txtDatNalDo range feeds DatOdDok/DatDoDok.
        If chSite.CheckState = CheckState.Unchecked Then
            DatOdNal = Convert.ToString(txtOd.Value)
            DatDoNal = Convert.ToString(txtDo.Value)
        End If

        If chSite1.CheckState = CheckState.Unchecked Then
            DatOdDok = Convert.ToString(txtDatNalOd.Value)
            DatDoDok = Convert.ToString(txtDatNalDo.Value)
        End If

        Dim OrgEd As String
        Dim Greska As Greski
        Dim MasNaslovGrOrg As String

        ' A filled org unit takes precedence over the group. If both fields are blank, OrgEd, Zo
        ' and MasNaslovGrOrg stay Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            Zo = ""
            MasNaslovGrOrg = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim grOrg As New BazaGrOrg
            ' If the group cannot be loaded, Zo stays Nothing, but the title is still built and
            ' OrgEd becomes "".
            If grOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = IzborCeni Then
                Zo = grOrg.DajNizaOrgEd
            End If
            ' The title is the label, code and name. For example, label "Group", code "5" and name
            ' "North" give "Group: 5 North".
            MasNaslovGrOrg = lblGOrgEd.Text.Trim & ": " & txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            OrgEd = ""
        End If

        If txtKomint.Text.Trim <> "" Then
            ImeKomint = lblKomint.Text & ": " & txtKomint.Text.Trim & " " & lblImeKomint.Text.Trim
        End If


        ' The first checked option wins, in the order document, summary, prices. If none of these
        ' is checked, the report falls back to per-article, which DrugoLoad preselects.
        If optDokum.Checked = IzborCeni Then
            PoKoja = KakovReport.PoDokument
        ElseIf optSumarno.Checked = IzborCeni Then
            PoKoja = KakovReport.Zbiren
        ElseIf optCeni.Checked = IzborCeni Then
            PoKoja = KakovReport.Detalen
        Else
            PoKoja = KakovReport.PoArtikl
        End If

        IzvMater.ORCpoDok(KadeIzv, txtTipNal.Text.Trim, txtTipDok.Text.Trim, OrgEd, txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, DatOdNal, DatDoNal, DatOdDok, DatDoDok, txtKomint.Text.Trim, Zo, MasNaslovGrOrg, PoKoja, ImeKomint)

    End Sub


    ''' <summary>
    ''' Picking a date means the user wants that range, so the "all dates" box is cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' The org unit and the org group are mutually exclusive. Entering one blanks the other, which
    ''' keeps IzvrsiPrikaz's precedence check unambiguous.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
    End Function
End Class
