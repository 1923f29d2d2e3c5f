''' <summary>
''' A report filter form, built on PodgOpst, that collects vehicle-related filters and passes them
''' to IzvCD.AnalDokVozila. The constructor fixes one of three modes, and that mode decides which
''' fields NacrtajEkran builds, which control gets focus, and which of two argument sets
''' IzvrsiPrikaz sends. In Analitika mode, picking an entry in lstIzv runs DefStiklirajKod, which
''' clears the org unit, document type and movement filters and then presets them. Validated and
''' ValueChanged handlers keep paired fields consistent: txtOrgEd and txtGOrgEd are mutually
''' exclusive, a date edit clears its checkbox, and lstObj is reloaded when txtKomint changes.
''' </summary>
Public Class PodgAnalVozila

    Inherits PodgOpst

    ''' <summary>
    ''' Set only in the constructor. Every layout and report branch below tests this value, so it
    ''' must not change after NacrtajEkran has run.
    ''' </summary>
    Private bPodOpcija As PodOpcii
    ''' <summary>
    ''' The txtKomint value that lstObj was last loaded for. It starts as Nothing, so the first
    ''' validation always compares as different.
    ''' </summary>
    Dim bBeseKom As String
    Private Enum PodOpcii
        Analitika
        Kartica
        KarticaArs
    End Enum

    ''' <summary>
    ''' Only "KART" and "ARS" select the two Kartica modes. Any other string, including an empty
    ''' one, gives Analitika.
    ''' </summary>
    Sub New(ByVal AktMoznost As String, ByVal wPodOpcija As String)
        MyBase.New("", AktMoznost, True)
        If wPodOpcija = "KART" Then
            bPodOpcija = PodOpcii.Kartica
        ElseIf wPodOpcija = "ARS" Then
            bPodOpcija = PodOpcii.KarticaArs
        Else
            bPodOpcija = PodOpcii.Analitika
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "AnalVozila"
    End Function


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        NovBezGroup()
        If bPodOpcija = PodOpcii.Analitika Then
            DodPoleMe("izvestaj", 20, lblIzv, lstIzv)
            ' The label shrinks by 80 and the list grows by 80 while moving 80 to the left. The
            ' list's right edge, Left+Width, therefore stays where it was, e.g.
            ' (300-80)+(200+80)=500.
            Dim dS As Int32 = 80
            With lblIzv
                .Width -= dS
            End With
            With lstIzv
                .Width += dS
                .Left -= dS
            End With
            lstIzv.Font = New Font(TekProm.fontTekNum, 10)
            NadoluTekMe(1)
        End If

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        ' Both Kartica modes start with chSite checked. In those modes it is the only date flag
        ' sent to the report.
        If bPodOpcija = PodOpcii.Kartica OrElse bPodOpcija = PodOpcii.KarticaArs Then chSite.Checked = True
        Dim pomfont As Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)
        NadoluTekMe(1)
        DodPoleOpisMe("p-art", 8, lblArt, txtArt, lblImeArt, 20)
        DodPoleMe("p-serbr", 18, lblKontrSer, txtKontrSer)
        txtKontrSer.Font = pomfont

        DodPoleMe(AltIm.NajdiOpcImeMaska("m-brsasia"), 18, lblKontrSerExt, txtKontrSerExt)
        txtKontrSerExt.Font = pomfont
        ' In KarticaArs this field is not built, but IzvrsiPrikaz still reads txtAltKontrSer.Text
        ' in every mode.
        If bPodOpcija <> PodOpcii.KarticaArs Then
            DodPoleMe("m-brmotor", 18, lblAltKontrSer, txtAltKontrSer)
            txtAltKontrSer.Font = pomfont
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroup(grboxOrgEd, pnlDesen, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("meni-TD", 16, lblTipDok, txtListTipDok)
        ZavrsiGroup(390)
        ' These groups are built only in Analitika. The Kartica call in IzvrsiPrikaz sends fixed
        ' blanks in their place.
        If bPodOpcija <> PodOpcii.Kartica AndAlso bPodOpcija <> PodOpcii.KarticaArs Then
            NovGroup(grboxDesnoDrugo, pnlDesen, "prazen")
            DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
            DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
            DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPole("m-obj", 18, lblSifra_Obj, lstObj)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-prodmst"), 6, lblSifMst, txtSifMest, lblImeMst, 15)
            DodPole("p-operator", 8, lblOperator, txtOperator)
            ZavrsiGroup(400)

            NovGroupCheckBox(grboxVlIzl, pnlDesen, "p-prik")
            DodPoleCheckBox("p-vlez", optVlez)
            DodPoleCheckBox("p-izlez", optIzlez)
            DodPoleCheckBox("pren-vlez", optPrenVlez)
            DodPoleCheckBox("pren-izlez", optPrenIzlez)
            ZavrsiGroupCheckBox(190)

            NovGroup(grboxPodr, pnlDesen, "p-nalog")
            DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
            DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
            DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
            DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
            DodPole("prazen", 12, lblch1, chSite1)

            ZavrsiGroup(400)
        End If
        DefContainer()

    End Sub
    ''' <summary>
    ''' Setting a date raises its ValueChanged handler, which unchecks the paired checkbox when the
    ''' value actually changes. chSite1 is checked only after txtDatNalOd is set, so its checked
    ''' state survives.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        SiteCheckPrik(True)
        NapolniIzvBat()

        btnEkran.Checked = True
    End Sub
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    ''' <summary>
    ''' Kartica modes have no report list or document filters, so focus starts on the article field
    ''' instead of the start date.
    ''' </summary>
    Private Sub DefKontrola()
        If bPodOpcija = PodOpcii.Kartica OrElse bPodOpcija = PodOpcii.KarticaArs Then
            Me.ActiveControl = txtArt
        Else
            Me.ActiveControl = txtOd
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Int32
        Return ZgolemenaVisina(2.9F)
    End Function

    ''' <summary>
    ''' Sets all four movement options at once. Both true and false are read by IzvrsiPrikaz as
    ''' SiteDali = True.
    ''' </summary>
    Private Sub SiteCheckPrik(ByVal wCheck As Boolean)
        optVlez.Checked = wCheck
        optIzlez.Checked = wCheck
        optPrenVlez.Checked = wCheck
        optPrenIzlez.Checked = wCheck
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim tekObj As String = ""
        ' Both an empty selection and code "0" mean no object filter.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then tekObj = lstObj.SelektiranaSifra
        Dim wDapDVn As String
        ' "V" when chDatVnes is checked, otherwise "D". Only the Analitika call uses it; the
        ' Kartica call always sends "D".
        wDapDVn = "D" : If chDatVnes.Checked Then wDapDVn = "V"
        Dim wNivo As String = ""
        Dim wOE As String ' 28.5.03
        Dim wGreska As Greski
        ' A single org unit takes precedence over a group. A group is loaded into wNivo through
        ' BazaGrOrg.Podigni, and if that load fails wNivo stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            wOE = txtOrgEd.Text.Trim : wNivo = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim bgr As New BazaGrOrg
            If bgr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, wGreska) Then wNivo = bgr.DajNizaOrgEd
            wOE = ""
        End If
        Dim dppVlezIzlez As VlezIzlezKoi
        dppVlezIzlez.VlezDali = optVlez.Checked
        dppVlezIzlez.IzlezDali = optIzlez.Checked
        dppVlezIzlez.VlezPrenDali = optPrenVlez.Checked
        dppVlezIzlez.IzlezPrenDali = optPrenIzlez.Checked

        ' SiteDali is True when all four or none are checked. For example, only optVlez checked
        ' gives False, and the individual flags are then used.
        If dppVlezIzlez.VlezDali AndAlso dppVlezIzlez.IzlezDali AndAlso dppVlezIzlez.VlezPrenDali AndAlso dppVlezIzlez.IzlezPrenDali Then
            dppVlezIzlez.SiteDali = True
        ElseIf Not dppVlezIzlez.VlezDali AndAlso Not dppVlezIzlez.IzlezDali AndAlso Not dppVlezIzlez.VlezPrenDali AndAlso Not dppVlezIzlez.IzlezPrenDali Then
            dppVlezIzlez.SiteDali = True
        Else
            dppVlezIzlez.SiteDali = False
        End If
        Dim AR As String = ""
        If bPodOpcija = PodOpcii.KarticaArs Then AR = "ARS"
        Dim dodDanas As Date = DateTime.Today

        ' Kartica modes force SiteDali to True, so the option checkboxes have no effect. They also
        ' pass "G", today's date for both nalog bounds, True for that flag, and "ARS" as the last
        ' argument only in KarticaArs.
        If bPodOpcija = PodOpcii.Kartica OrElse bPodOpcija = PodOpcii.KarticaArs Then
            dppVlezIzlez.SiteDali = True
            IzvCD.AnalDokVozila("G", "", "", wOE, wNivo, "", "", "", "", txtOd.Value, txtDo.Value, chSite.Checked, dodDanas, dodDanas, True, "", "", "", "", dppVlezIzlez, "", "", "D", txtArt.Text.Trim, txtKontrSer.Text.Trim, txtKontrSerExt.Text.Trim, txtAltKontrSer.Text.Trim, AR)
        Else
            IzvCD.AnalDokVozila(KadeIzv, txtTipNal.Text, txtListTipDok.Text, wOE, wNivo, txtBrNalOd.Text, txtBrNalDo.Text, txtBrDokOd.Text, txtBrDokDo.Text, txtOd.Value, txtDo.Value, chSite.Checked, txtDatNalOd.Value, txtDatNalDo.Value, chSite1.Checked, txtKomint.Text, tekObj, txtSifMest.Text, txtNivo.Text, dppVlezIzlez, txtPat.Text, txtOperator.Text, wDapDVn, txtArt.Text.Trim, txtKontrSer.Text.Trim, txtKontrSerExt.Text.Trim, txtAltKontrSer.Text.Trim, "")
        End If

    End Sub

    ''' <summary>
    ''' Changing either bound of txtOd/txtDo unchecks chSite, so the edited range is sent with that
    ''' flag False unless the user checks it again.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' The same rule as above, applied to the nalog date range and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Clearing the other field keeps only one org filter filled, consistent with the precedence in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""

    End Sub

    ''' <summary>
    ''' Fills lstIzv with seven codes. They must match the codes tested in DefStiklirajKod; any
    ''' other code only blanks the filters.
    ''' </summary>
    Private Sub NapolniIzvBat()
        Dim bind As New hndIzvBat
        With bind
            .Dodaj_1_Izv("vlez", "izvbat-vlez", "")
            .Dodaj_1_Izv("izlez-prod-kons", "izvbat-izlez-prod-kons", "")
            .Dodaj_1_Izv("realiz", "izvbat-realiz", "")
            .Dodaj_1_Izv("zadprod", "izvbat-zadprod", "")
            .Dodaj_1_Izv("isprkons", "izvbat-isprkons", "")
            .Dodaj_1_Izv("odjkons", "izvbat-odjkons", "")
            .Dodaj_1_Izv("site", "izvbat-site", "")
        End With
        bind.NapolniLista(lstIzv)

    End Sub


    ''' <summary>
    ''' Reloads the object list only when the trimmed komint code differs from the last one. An
    ''' emptied code clears lstObj and loads nothing.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim tekKom As String = txtKomint.Text.Trim
        If bBeseKom <> tekKom Then
            lstObj.BrisiCelaLista()
            If tekKom <> "" Then
                UnvKomObj.KomObjZemi(tekKom, lstObj)
            End If
            bBeseKom = tekKom
        End If

    End Sub

    Private Sub lstIzv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstIzv.SelectedIndexChanged
        DefStiklirajKod()
    End Sub
    ''' <summary>
    ''' BlankSiteVars runs first, so each preset starts from empty fields and all options unchecked.
    ''' For example, "odjkons" leaves only optIzlez checked and types "18,19". The name labels are
    ''' then refreshed from whatever codes the preset left, which may be blank.
    ''' </summary>
    Private Sub DefStiklirajKod()
        Dim selKod As String = lstIzv.SelektiranaSifra
        BlankSiteVars()
        If selKod = "vlez" Then
            txtGOrgEd.Text = "MAG+PR"
            optVlez.Checked = True
            txtListTipDok.Text = "2,102,132"
        ElseIf selKod = "izlez-prod-kons" Then
            txtGOrgEd.Text = "P+K"
            optIzlez.Checked = True
            txtListTipDok.Text = "18,19,100,101"
        ElseIf selKod = "realiz" Then
            txtGOrgEd.Text = "MAG+PR"
            optIzlez.Checked = True
            txtListTipDok.Text = "1,3,100,101"
        ElseIf selKod = "site" Then
            txtGOrgEd.Text = "M+P+K"
            SiteCheckPrik(True)
            txtListTipDok.Text = ""
        ElseIf selKod = "zadprod" Then
            optPrenVlez.Checked = True
            optPrenIzlez.Checked = True
            txtListTipDok.Text = "4,5"
        ElseIf selKod = "isprkons" Then
            optPrenVlez.Checked = True
            optPrenIzlez.Checked = True
            txtListTipDok.Text = "8,9"
        ElseIf selKod = "odjkons" Then
            optIzlez.Checked = True
            txtListTipDok.Text = "18,19"
        End If
        lblImeOrgEd.Text = BazaOrgEd.ImeDaj(txtOrgEd.Text)
        lblGImeOrgEd.Text = BazaGrOrg.ImeDaj(txtGOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Unchecking all four options here means a code with no preset ends with none checked, and
    ''' IzvrsiPrikaz treats that as SiteDali = True.
    ''' </summary>
    Private Sub BlankSiteVars()
        txtOrgEd.Text = ""
        lblImeOrgEd.Text = ""
        txtGOrgEd.Text = ""
        lblGImeOrgEd.Text = ""
        txtListTipDok.Text = ""
        SiteCheckPrik(False)
    End Sub

End Class
