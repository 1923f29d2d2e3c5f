' Collects filters for the report titled by ImeIzvestaj and passes them to IzvNal.PreglTranspNal.
' NacrtajEkran lays out the controls, DrugoLoad sets captions and defaults, and IzvrsiPrikaz turns
' the choices into report arguments. The CheckedChanged and Validated handlers tie the controls
' together: checking chPrikPresm or chSamoPresm hides and resets the city group, and chGrad is
' shown only while some city in lstGradovi is checked. The Skopje field, read once from the
' Sif_Grad_Glaven parameter, is both the city filter for the two city-code options and a separate
' report argument.
Imports KonstantniPromenlivi
Imports TipMaticenPodatok
Imports WTrgP.modPrv


Partial Public Class PodgTranspNal
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once, when the form is created, and trimmed so that it can be passed straight to the
    ''' report as a city code.
    ''' </summary>
    Dim Skopje As String = TekParam.ZemiStr("Sif_Grad_Glaven").Trim


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA TRANSPORTNI NALOZI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' Width and height are written as sums, 500 + 50 = 550 and 832 + 48 = 880.
        OpstiPodatociForma("meni-spec_mat_dok", 500 + 50, TekProm.fontTekNum, 9, 832 + 48)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The layout calls run in begin, add and end groups, and controls are placed in the order
        ' they are added, so moving a call moves its field on the form.
        NovContainer(pnlLev)
        NovGroupRadio(grboxOpt, pnlLev, "p-prik")
        DodPoleRadio("m-vozac", optVozacReg)
        DodPoleRadio("prevoznik", optPrevoznik)
        ' Closes the radio group with a width of 50 + 50 + 50 + 40 = 190; the checkbox group below
        ' uses the same width.
        ZavrsiGroupRadio(50 + 50 + 50 + 40)

        NovBezGroup()
        ' (+5 - 4) / 100 moves the cursor down by 0.01 before the ungrouped fields.
        NadoluTekMe((+5 - 4) / 100)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 9, lblCh, chSite)
        DodPoleMe("m-brnal", 6, lblBrNalOd, txtBrNalOd)
        DodPoleMeDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 10)
        DodPoleOpisMe("p-tipvozilo", 10, lblVidVoz, txtVidVoz, lblImeVidVoz, 10)
        DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
        ZavrsiNovBezGroup()
        NovGroupCheckBox(grboxPrik, pnlLev, "p-prik")
        DodPoleCheckBox("p-presm", chPrikPresm)
        DodPoleCheckBox("p-samo_presm", chSamoPresm)
        ZavrsiGroupCheckBox(50 + 50 + 50 + 40)

        NovContainer(pnlDesen)
        NovGroup(grboxGrad, pnlDesen, "p-grad")
        DodPole("prazen", 15, lblSite, optSite)
        DodPole("prazen", 10, lblGradovi, lstGradovi)
        ' Moves down by 8/10 + 4/10 = 1.2 so that the checkbox list has room before the options
        ' placed under it.
        NadoluTekMe(8 / 10 + 4 / 10)
        DodPole("prazen", 15, lblChGrad, chGrad)
        DodPole("prazen", 15, lblSamoSK, optSamoSK)
        DodPole("prazen", 15, lblBezSK, optBezSK)
        ZavrsiGroup(390)
        DefContainer()
    End Sub
    ''' <summary>
    ''' Runs after the layout, so the controls it sets up already exist.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Setting this value can fire txtDatNalOd_ValueChanged, which unchecks chSite.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        'lstGradovi
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        chGrad.Text = resTek.GetStrRob("p-kontra")
        ' Hidden at start; lstGradovi_Validated shows it once a city is checked.
        chGrad.Visible = False
        optSite.Text = resTek.GetStrRob("p-po_izbor")
        optSite.Checked = True
        optSamoSK.Text = resTek.GetStrRob("p-samoSK")
        optBezSK.Text = resTek.GetStrRob("p-bezSK")

        'grboxPrik
        grboxPrik.Top = grpKadePrikazi.Top
        ' Puts grboxPrik beside grpKadePrikazi with a 10-pixel gap.
        grboxPrik.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        ' Checking this fires chPrikPresm_CheckedChanged, so the form opens with the city group
        ' hidden and all city choices cleared.
        chPrikPresm.Checked = True
        'txtKurs
        txtKurs.Text = "61"
        optVozacReg.Checked = True
        optVozacReg.Text = optVozacReg.Text & "/" & resTek.GetStrRob("regist")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Passes 2 + 9/10 = 2.9 to ZgolemenaVisina.
        Return ZgolemenaVisina(2 + 9 / 10)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const Da As Boolean = True
        Dim DatOd As String
        Dim DatDo As String
        Dim lCekGr As String = lstGradovi.DajCekiraniPoNovo
        Dim lSamoSk As DaNe = DaNe.Ne
        Dim lDaliPresm As DaNe = DaNe.Ne
        Dim lSamoPresm As DaNe = DaNe.Ne
        Dim lKurs As Decimal = 1
        Dim ZemiStvarniPreven As DaNe = DaNe.Da
        ' When chSite is checked, DatOd and DatDo stay Nothing and the report gets no date range.
        If Not chSite.Checked Then
            DatOd = Convert.ToString(txtDatNalOd.Value)
            DatDo = Convert.ToString(txtDatNalDo.Value)
        End If
        ' Either presm checkbox forces optSite on, so the city options below fall through to the
        ' checked list.
        If chPrikPresm.Checked = Da Then
            lDaliPresm = DaNe.Da
            optSite.Checked = True
        End If
        If chSamoPresm.Checked = Da Then
            lSamoPresm = DaNe.Da
            optSite.Checked = True
        End If

        ' Both city-code options replace the checked list with Skopje and differ only in lSamoSk:
        ' optSamoSK sends Ne and optBezSK sends Da. With neither option on, a checked chGrad sends
        ' Da and keeps the checked list.
        If optSamoSK.Checked = Da Then
            lCekGr = Skopje
            lSamoSk = DaNe.Ne
        ElseIf optBezSK.Checked = Da Then
            lCekGr = Skopje
            lSamoSk = DaNe.Da
        ElseIf chGrad.Checked = Da Then
            lSamoSk = DaNe.Da
        End If
        lKurs = Konv.ObjVoDec(txtKurs.Text)
        ' A rate of 0 goes to the report as 1.
        If lKurs = 0 Then
            lKurs = 1
        End If
        ' The driver/registration option sends Ne, and the carrier option keeps the default Da.
        If optVozacReg.Checked = Da Then
            ZemiStvarniPreven = DaNe.Ne
        End If
        IzvNal.PreglTranspNal(KadeIzv, DatOd, DatDo, txtBrNalOd.Text, txtBrNalDo.Text, txtOrgEd.Text, txtPrev.Text, lCekGr, lSamoSk, txtVidVoz.Text, Skopje, lDaliPresm, lSamoPresm, lKurs, ZemiStvarniPreven)
    End Sub

    ''' <summary>
    ''' Handles both date pickers, so changing either end of the range unchecks chSite and the dates
    ''' are used.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged, txtDatNalOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub lstGradovi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGradovi.Validated
        Const Da As Boolean = True
        ' When nothing is checked, chGrad is also cleared, so a hidden checkbox cannot change
        ' lSamoSk in IzvrsiPrikaz.
        If lstGradovi.DaliECekirano = Da Then
            chGrad.Visible = True
        Else
            chGrad.Checked = False
            chGrad.Visible = False
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-obrspremnar", "a-preglnar", _
                            "a-obrotspremnar", "a-obrzatvfri", "a-preglfri", _
                            "a-obrotvfri", "a-blok-komint", _
                            "a-blok-kom-avt", "a-pregl_transpnal"}
    End Function

    Private Sub optSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSite.CheckedChanged

    End Sub

    Private Sub chPrikPresm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikPresm.CheckedChanged
        Const Da As Boolean = True
        ' Unchecking chSamoPresm fires its handler, and its else branch shows grboxGrad. Hiding
        ' grboxGrad after that call is what leaves it hidden.
        If chPrikPresm.Checked = Da Then
            chSamoPresm.Checked = False
            lstGradovi.Decekiraj()
            chGrad.Checked = False
            optSite.Checked = True
            grboxGrad.Visible = False
        Else
            grboxGrad.Visible = True
        End If

    End Sub

    Private Sub chsamoPresm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSamoPresm.CheckedChanged
        Const Da As Boolean = True
        ' Mirrors chPrikPresm_CheckedChanged, so at most one of the two presm checkboxes stays
        ' checked.
        If chSamoPresm.Checked = Da Then
            chPrikPresm.Checked = False
            lstGradovi.Decekiraj()
            chGrad.Checked = False
            optSite.Checked = True
            grboxGrad.Visible = False
            chPrikPresm.Checked = False
        Else
            grboxGrad.Visible = True
        End If
    End Sub
End Class
