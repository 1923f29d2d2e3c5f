' Builds a report-parameter form and, on display, turns its filters into arguments for
' IzvProizvodstvo.ServisPreglRN. NacrtajEkran lays out two panels of fields, DrugoLoad sets
' defaults and control names, and IzvrsiPrikaz reads the fields between StartPfm and StopPfm. The
' phase value passed to the constructor decides whether the button that opens a new MaskRabNServis
' is shown, and it is also sent to the report. A second, smaller form, PodgAsortiman, draws an
' empty left panel and only calls IzvMatic.PregAsortimani.
Partial Public Class PodgAutoInter

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once per instance from the "rabn_vreminja" parameter and trimmed; only the exact value
    ''' "D" adds the finished-but-not-closed checkbox to the layout.
    ''' </summary>
    Private RabN_Vreminja As String = TekParam.ZemiStr("rabn_vreminja").Trim
    ''' <summary>
    ''' Holds "1" until the constructor overwrites it with wFazaRabNal.
    ''' </summary>
    Private bFazaRabNal As String = "1"

    Public Sub New(ByVal AktMoznost As String, ByVal wFazaRabNal As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
        bFazaRabNal = wFazaRabNal
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgAutoInter"
    End Function

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' The org-unit field starts with the value of Zemi.ProizOrgTrosok, and DrugoLoad also
        ' gives it focus.
        txtOrgEd.Text = Zemi.ProizOrgTrosok

        DodPoleOpisMe("m-brsasia", 14, lblArt, txtArt, lblImeArt, 15)


        DodPoleMe("m-dat-otv", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("prazen", 15, lblOtvoreni, chOtvoreni)

        ' Without "D" the checkbox is left out of the layout, but DrugoLoad still sets its text
        ' and IzvrsiPrikaz still reads its Checked state.
        If RabN_Vreminja = "D" Then
            DodPoleMe("prazen", 15, lblZavrseniNezatv, chZavrseniNezatv)
        End If

        DodPoleMe("prazen", 15, lblZatvoreni, chZatvoreni)
        DodPoleMe("prazen", 15, lblPodGarancija, chPodGarancija)
        DodPoleMe("prazen", 15, lblDrugi, chDrugi)


        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 15)

        NadoluTekMe(1)
        DodButtonMe("prazen", 20, btnNov)
        btnNov.BackColor = ObrOpst.BojaPozadinaObr
        btnNov.Height *= 2
        btnNov.Text = resTek.GetStrRob("priem-vozilo")
        btnNov.TabStop = False
        ' The new-record button appears only when the phase is exactly "1".
        If bFazaRabNal <> "1" Then
            btnNov.Visible = False
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()

        DodPoleOpisMe("m-primil_vrab", 6, lblRabotnik, txtRabotnik, lblImeRabotnik, 15)

        DodPoleOpisMe("servisiral", 4, lblRabotnik2, txtRabotnik2, lblImeRabotnik2, 15)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxAltOpt, pnlDesen, "prazen")
        DodPoleRadio("site", optAltSite)
        DodPoleRadio("montaza", optAltMont)
        DodPoleRadio("demontaza", optAltDeMont)
        DodPoleRadio("p-servis", optAltServis)
        ' Because "site" is preselected and the group is then hidden, OEZ1 in IzvrsiPrikaz stays
        ' empty unless another option is checked elsewhere.
        optAltSite.Checked = True
        ZavrsiGroupRadio(200)
        grboxAltOpt.Visible = False
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        btnEkran.Checked = True

        chOtvoreni.Checked = True
        chPodGarancija.Checked = True
        chDrugi.Checked = True

        chDrugi.Text = resTek.GetStrRob("p-drugi")
        chPodGarancija.Text = resTek.GetStrRob("p-pod_garanc")
        chZatvoreni.Text = resTek.GetStrRob("p-zatv")
        chOtvoreni.Text = resTek.GetStrRob("p-otvoreni")
        chZavrseniNezatv.Text = resTek.GetStrRob("zavrseni-nezatv")

        ' Adds 40 to the width so the longer caption fits.
        chZavrseniNezatv.Width += 40

        ' Sets the start date to the first date of the current year. The line that checks chSite
        ' comes after this one, because the txtOd/txtDo ValueChanged handler unchecks chSite if
        ' the assignment raises that event.
        txtOd.Value = PrvDatumGod(Now)

        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")

        IminjataPostavi()

        txtArt.VoForma = Me

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtKomint.Name = "tKomint"
        txtArt.Name = "tArt"
        txtSerBr.Name = "tSerBr"

        chOtvoreni.Name = "cOtvoreni"
        chZatvoreni.Name = "cZatvoreni"
        chPodGarancija.Name = "cPodGarancija"
        chDrugi.Name = "cDrugi"
        chZavrseniNezatv.Name = "cZavrseniNezatv"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function


    Protected Overrides Function TocnaSirinaLevPanel() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Try

            ' StartPfm runs inside the Try, so StopPfm in the Finally runs even if building the
            ' report throws.
            StartPfm()
            Dim wOd As String = ""
            Dim wDo As String = ""
            Dim bOtvoreni As DaNe = DaNe.Da, bZatvoreni As DaNe = DaNe.Da
            Dim bPodGarancija As DaNe = DaNe.Da, bDrugi As DaNe = DaNe.Da
            Dim bZavrseniNezatv As Boolean
            Dim OEZ1 As String

            ' When "all dates" is checked, wOd and wDo are sent as empty strings. For example,
            ' with chSite unchecked and a 1–31 range, both dates are converted by Konv.ObjVoStr
            ' and passed.
            If chSite.Checked = False Then
                wOd = Konv.ObjVoStr(txtOd.Value)
                wDo = Konv.ObjVoStr(txtDo.Value)
            End If
            ' Each status flag starts as Da and becomes Ne only if its checkbox is unchecked, so
            ' hidden checkboxes keep whatever state they last had.
            If chOtvoreni.Checked = False Then bOtvoreni = DaNe.Ne
            If chZatvoreni.Checked = False Then bZatvoreni = DaNe.Ne
            If chPodGarancija.Checked = False Then bPodGarancija = DaNe.Ne
            If chDrugi.Checked = False Then bDrugi = DaNe.Ne
            bZavrseniNezatv = chZavrseniNezatv.Checked

            OEZ1 = ""
            ' Maps the selected option to a code: montaza gives "M", demontaza "D", servis "S",
            ' and "site" (or no option) gives "".
            If optAltMont.Checked Then
                OEZ1 = "M"
            ElseIf optAltDeMont.Checked Then
                OEZ1 = "D"
            ElseIf optAltServis.Checked Then
                OEZ1 = "S"
            End If


            IzvProizvodstvo.ServisPreglRN(KadeIzv, txtOrgEd.Text, wOd, wDo, txtKomint.Text, bPodGarancija, bDrugi, bOtvoreni, bZatvoreni, txtRabotnik.Text, txtArt.Text, txtRabotnik2.Text, bZavrseniNezatv, OEZ1, bFazaRabNal)

        Finally
            StopPfm()
        End Try

    End Sub
    ''' <summary>
    ''' Any change to either date unchecks "all dates", so the chosen range is actually applied.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Dim Meni(7) gives eight entries, indices 0 through 7, and the first is left empty.
        Dim Meni(7) As String

        Meni(0) = ""
        Meni(1) = "a-autoauto"
        Meni(2) = "a-servis_auto-delovi"
        Meni(3) = "a-servis_auto-fakt"
        Meni(4) = "a-servis_rn_pecat"
        Meni(5) = "a-servis_rn_pregl"
        Meni(6) = "a-servis_rn_kartica"
        Meni(7) = "a-potr-servis"
        DefMeniLevo = Meni
    End Function

    ''' <summary>
    ''' Hides the open and closed checkboxes while finished-not-closed is checked; their Checked
    ''' values are still passed to the report.
    ''' </summary>
    Private Sub chZavrseniNezatv_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chZavrseniNezatv.CheckedChanged
        chZatvoreni.Visible = Not chZavrseniNezatv.Checked
        chOtvoreni.Visible = Not chZavrseniNezatv.Checked
    End Sub

    Private Sub btnNov_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNov.Click
        NovDokument()
    End Sub

    ''' <summary>
    ''' Each click opens a fresh MaskRabNServis as an MDI child of oForm, bound to a new BazaRabN
    ''' with "P" and "1" and marked Ednokraten.
    ''' </summary>
    Private Sub NovDokument()
        Try

            Dim prWrn As New BazaRabN
            Dim Maska As New MaskRabNServis(prWrn, AktMoznost, "P", "1")

            Maska.Ednokraten = True

            Maska.MdiParent = oForm
            Maska.Show()
            Maska.BringToFront()

        Finally

        End Try
    End Sub
End Class

Partial Public Class PodgAsortiman

    Private GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)

        ' Uses the Mala mask type, while PodgAutoInter uses Gusta.
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        ' Only moves the layout down slightly; no input fields are added, so the report takes
        ' nothing but KadeIzv.
        NadoluTekMe(0.01)

        ZavrsiNovBezGroup()


        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        btnEkran.Checked = True
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    ''' <summary>
    ''' Left empty, so nothing changes after confirmation, unlike PodgAutoInter, which refocuses the
    ''' org-unit field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        ' StartPfm is called before the Try, so StopPfm runs only if StartPfm returned normally.
        StartPfm()
        Try

            IzvMatic.PregAsortimani(KadeIzv)

        Finally
            StopPfm()
        End Try

    End Sub


End Class
