''' <summary>
''' Builds and runs the parameter screen for four production reports, chosen by the string in
''' KojIzv: PotrSur, PotrNorm, TekPvo, and any other value, which runs the per-work-order production
''' report. NacrtajEkran lays out only the fields that mode uses. DrugoLoad then fills defaults from
''' TekParam and resource texts. The CheckedChanged and Validated handlers keep options and
''' document-type inputs from conflicting. IzvrsiPrikaz reads the controls into flags and
''' comma-joined code lists and calls the report method for the mode. Layout, defaults, focus and
''' the run all branch on sKojIzv, so KojIzv has to be set before they run.
''' </summary>
Public Class PodgPvoPoRabNal
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is created; DrugoLoad compares it with a single company code to
    ''' preset chCenaOdSur.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' The five defaults are read once when the form is created, and DrugoLoad writes them into the
    ''' org-unit and document-type fields as text.
    ''' </summary>
    Dim DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Dim DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Dim DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Dim DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    Dim DefProizTipdProizv2 As Integer = TekParam.ZemiInt("proiz_tipd_proizv2")

    Protected Overrides Function ImeInterno() As String
        ' The user name and the mode both go into the key, so each user gets a separate internal
        ' name for each of the four report modes.
        Return ImeNaUserot & sKojIzv & "PodgPvoPopRabNal"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' PotrSur and PotrNorm return an empty title, and only TekPvo and the fallback mode get a
        ' heading text.
        If sKojIzv = "PotrSur" Then
            Return ""
        ElseIf sKojIzv = "PotrNorm" Then
            Return ""
        ElseIf sKojIzv = "TekPvo" Then
            Return "PROIZVODSTVO VO TEK"
        Else
            Return "PROIZVODSTVO PO RABOTNI NALOZI"
        End If
    End Function


    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblOrgEdPvo As New Label
    Dim lblImeOrgEdPvo As New Label
    Dim WithEvents txtOrgEdPvo As New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)
    Dim lblOrgEdZal As New Label
    Dim lblImeOrgEdZal As New Label

    Dim WithEvents txtOrgEdZal As New TugaSifra("OrgEd", 6, lblImeOrgEdZal, Nothing)
    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Dim WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Dim lblTipDokTros As New Label
    Dim lblImeTipDokTros As New Label
    Dim WithEvents txtTipDokTros As New TugaSifra("TipDok", 6, lblImeTipDokTros, Nothing)
    Dim lblTipDokTros2 As New Label
    Dim lblImeTipDokTros2 As New Label
    Dim WithEvents txtTipDokTros2 As New TugaSifra("TipDok", 6, lblImeTipDokTros2, Nothing)
    Dim lblTDPvo2 As New Label
    Dim lblImeTDPvo2 As New Label
    Dim WithEvents txtTDPvo2 As New TugaSifra("TipDok", 6, lblImeTDPvo2, Nothing)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim lblBrDok As New Label
    Dim WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblPrikazi As New Label
    Dim lblOpisPrikazi As New Label
    Dim WithEvents txtPrikazi As New StrTextBox(1, "TPS", False, GreskaProv)
    Dim lblStavki As New Label
    Dim WithEvents chStavki As New OpstCheckBox
    Dim lblNedProd As New Label
    Dim WithEvents chNedProd As New OpstCheckBox
    Dim lblDnPlan As New Label
    Dim WithEvents chDnPlan As New OpstCheckBox
    Dim lblKolkuMesta As New Label
    Dim WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Dim lblOpisKolkuMesta As New Label
    Dim lblProcPvo As New Label
    Dim lblDodProcPvo As New Label
    Dim WithEvents txtProcPvo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 5)
    Dim lblVrSpor As New Label
    Dim WithEvents chVrSpor As New OpstCheckBox

    Dim lblPodrDat As New Label
    Dim WithEvents chPodrPoDat As New OpstCheckBox
    Dim lblGrpPoArt As New Label
    Dim WithEvents chGrpPoArt As New OpstCheckBox
    Dim lblGrpPoPodg As New Label
    Dim WithEvents chGrpPoPodg As New OpstCheckBox
    Dim lblCenaOdSur As New Label
    Dim WithEvents chCenaOdSur As New OpstCheckBox
    Dim optProsiren As New OpstRadioButton
    Dim optStandard As New OpstRadioButton
    Dim grboxOpt As New GroupBox
    Dim lblTipDokNab As New Label
    Dim WithEvents lstTipDokNab As New OpstChkListBox
    Dim lblTipDokProd As New Label
    Dim WithEvents lstTipDokProd As New OpstChkListBox
    ''' <summary>
    ''' Report mode, set only through KojIzv; every branch in layout, defaults, focus and
    ''' IzvrsiPrikaz tests this string.
    ''' </summary>
    Dim sKojIzv As String
    Dim grboxLev, grboxOrg As New GroupBox
    ''' <summary>
    ''' When this parameter is "N", the fixed-cost scheme field is laid out for PotrNorm, and
    ''' IzvrsiPrikaz sends SemaFix as Da with the field's text.
    ''' </summary>
    Dim ProizvFixTrosUsl As String = TekParam.ZemiStr("ProizvFixTrosUsl")
    Dim lblSemaFix As New Label
    Dim WithEvents txtSemaFix As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblBrProekt As New Label
    Dim lblImeBrProekt As New Label
    Dim WithEvents txtProekt As New TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)
    Dim lblPoDatumRabNal As New Label
    Dim WithEvents chPoDatumRabNal As New OpstCheckBox
    Dim lblPoDatumDok As New Label
    Dim WithEvents chPoDatumDok As New OpstCheckBox
    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Dim WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Dim WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Dim WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        ' The standard/extended radio group appears only in PvoPoRN mode, and IzvrsiPrikaz turns
        ' it into the Prosiren flag.
        If sKojIzv = "PvoPoRN" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-standard", optStandard)
            DodPoleRadio("p-prosiren", optProsiren)
            ZavrsiGroupRadio(190)
        End If
        NovBezGroup()

        If sKojIzv = "TekPvo" Then
            DodPoleOpisMe("p-orged_zal", 6, lblOrgEdZal, txtOrgEdZal, lblImeOrgEdZal, 10)
        End If

        DodPoleOpisMe("p-orged_tros", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-orged_proiz", 6, lblOrgEdPvo, txtOrgEdPvo, lblImeOrgEdPvo, 10)
        ' TekPvo shows no document-type fields here; the other modes get the consumption type and
        ' then the production type. PotrNorm also gets a second unlabelled field for each type and
        ' extra spacing.
        If sKojIzv = "TekPvo" Then
        Else
            If sKojIzv = "PotrNorm" Then
                NadoluTekMe(1)
            End If
            DodPoleOpisMe("p-TD_tros", 6, lblTipDokTros, txtTipDokTros, lblImeTipDokTros, 10)
            If sKojIzv = "PotrNorm" Then
                DodPoleOpisMe("prazen", 6, lblTipDokTros2, txtTipDokTros2, lblImeTipDokTros2, 10)
            End If
            DodPoleOpisMe("p-TD_pvo", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            If sKojIzv = "PotrNorm" Then
                DodPoleOpisMe("prazen", 6, lblTDPvo2, txtTDPvo2, lblImeTDPvo2, 10)
                NadoluTekMe(1)
            End If
        End If

        ' In PvoPoRN the second production type gets its own caption row. DrugoLoad appends "2" to
        ' that caption outside PotrNorm.
        If sKojIzv = "PvoPoRN" Then
            DodPoleOpisMe("p-TD_pvo", 6, lblTDPvo2, txtTDPvo2, lblImeTDPvo2, 10)
        End If

        DodPoleMe("p-br_rabnal", 5, lblBrDok, txtBrDok)
        ' Places the "to" number beside the "from" number on the same row, so both ends of the
        ' work-order range share one label.
        DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' TekPvo uses only a single start date, so txtDo and the "all dates" box are added only in
        ' the other modes.
        If sKojIzv = "TekPvo" Then
        Else

            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 9, lblch, chSite)
        End If
        ' Each mode adds its own option block. txtSifArt is placed here for PotrSur and on the
        ' right panel for PotrNorm, and a form has only one mode, so it is laid out once.
        If sKojIzv = "TekPvo" Then
            DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            DodPoleOpisMe("p-prik", 5, lblProcPvo, txtProcPvo, lblDodProcPvo, 10)
            DodPoleMe("prazen", 16, lblNedProd, chNedProd)
            DodPoleMe("prazen", 16, lblDnPlan, chDnPlan)
        ElseIf sKojIzv = "PotrSur" Then
            DodPoleOpisMe("p-prik", 2, lblPrikazi, txtPrikazi, lblOpisPrikazi, 15)
            DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleMe("prazen", 15, lblStavki, chStavki)
        ElseIf sKojIzv = "PotrNorm" Then
            DodPoleMe("prazen", 15, lblVrSpor, chVrSpor)
            DodPoleMe("prazen", 15, lblPodrDat, chPodrPoDat)
            DodPoleMe("prazen", 15, lblGrpPoArt, chGrpPoArt)
            DodPoleMe("prazen", 15, lblCenaOdSur, chCenaOdSur)
            DodPoleMe("prazen", 15, lblPoDatumRabNal, chPoDatumRabNal)
            DodPoleMe("prazen", 15, lblPoDatumDok, chPoDatumDok)

        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        ' Only PotrNorm fills the right panel: the checkable document-type lists in one group, and
        ' the article, subgroup and group filters in another.
        If sKojIzv = "PotrNorm" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            ' The scheme field is laid out only when the fixed-cost parameter is "N". DrugoLoad
            ' hides it even then, and chVrSpor shows it.
            If ProizvFixTrosUsl = "N" Then
                DodPoleMe("p-fixtros_posema", 4, lblSemaFix, txtSemaFix)
            End If
            DodPoleMe("prazen", 15, lblGrpPoPodg, chGrpPoPodg)
            DodPoleMe("p-TD_tros", 16, lblTipDokProd, lstTipDokProd)
            NadoluTekMe(5)
            DodPoleMe("p-TD_pvo", 16, lblTipDokNab, lstTipDokNab)
            NadoluTekMe(5)
            ZavrsiNovBezGroup()
            NovBezGroup()
            DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
            DodPoleOpisMe("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 20)
            DodPoleOpisMe("Grupa", 3, lblGr, txtGr, lblImeGr, 20)
            ZavrsiNovBezGroup()
        End If
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus is set first, and defaults are then written as text. Org units and document types
        ' come from TekParam integers, so a stored 12 appears as "12".
        DefKontrola()
        txtOrgEd.Text = DefProizOrgTrosok.ToString
        txtOrgEdPvo.Text = DefProizOrgProizv.ToString
        txtTipDok.Text = DefProizTipdProizv.ToString
        ' In PotrNorm the second production type starts empty, so it joins sTipDokProd only if the
        ' user types one. The other modes get the stored default.
        If sKojIzv <> "PotrNorm" Then
            txtTDPvo2.Text = DefProizTipdProizv2.ToString()
        End If
        txtTipDokTros.Text = DefProizTipdTrosok.ToString
        chSite.Text = resTek.GetStrRob("p-check")
        If sKojIzv <> "TekPvo" Then
            txtOd.Value = DatVre.PrvDatumGod(Now())
        Else
            ' TekPvo presets the stock org unit to a fixed code and relabels the date field as the
            ' planned production start.
            txtOrgEdZal.Text = "3"
            lblOd.Text = resTek.GetStrRob("p-plan_pvo_od")
            lblBrDok.Text = resTek.GetStrRob("p-br_rabnal")
        End If
        chSite.Checked = True
        lblOpisPrikazi.Text = resTek.GetStrRob("p-trgotsite")

        chPoDatumRabNal.Text = resTek.GetStrRob("p-po_datrabnal")
        ' Starts hidden but checked. chVrSpor reveals it, so GrbjPoDat stays Da unless the user
        ' later checks chPoDatumDok.
        chPoDatumRabNal.Visible = False
        chPoDatumRabNal.Checked = True
        ' Shifted 170 pixels left and aligned with chVrSpor's row, so it shares that row. The
        ' label is sent to the back so it does not cover the checkbox.
        chPoDatumRabNal.Left -= 170
        chPoDatumRabNal.Top = chVrSpor.Top
        lblPoDatumRabNal.SendToBack()
        lblVrSpor.SendToBack()

        chPoDatumDok.Text = resTek.GetStrRob("p-po_datdok")
        chPoDatumDok.Visible = False
        ' Placed on chPodrPoDat's row in the same way. Both labels go to the back so the
        ' overlapping checkboxes stay clickable.
        chPoDatumDok.Left -= 170
        chPoDatumDok.Top = chPodrPoDat.Top
        lblPodrDat.SendToBack()
        lblPoDatumDok.SendToBack()
        chVrSpor.Text = resTek.GetStrRob("p-vr_spor")
        chPodrPoDat.Visible = False
        chPodrPoDat.Text = resTek.GetStrRob("p-podr") & " " & LCase(resTek.GetStrRob("p-po_dat"))
        chGrpPoArt.Visible = False
        chGrpPoArt.Text = resTek.GetStrRob("p-grpby_art")
        chStavki.Text = resTek.GetStrRob("p-zb_poart")
        If sKojIzv <> "PotrNorm" Then
            ' Outside PotrNorm the second production-type caption gets "2" appended to tell it
            ' apart from the first.
            lblTDPvo2.Text &= "2"
        End If
        txtPrikazi.Text = "S"
        optStandard.Checked = True
        If sKojIzv = "TekPvo" Then
            chNedProd.Text = resTek.GetStrRob("p-ned_plan")
            chDnPlan.Text = resTek.GetStrRob("p-dn_plan")
            txtKolkuMesta.Text = "3"
            lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
            ' TekPvo shows a percentage with a default of 90, and IzvrsiPrikaz sends 100 minus it,
            ' so 90 becomes 10.
            lblProcPvo.Text &= " " & resTek.GetStrRob("do")
            lblDodProcPvo.Text = resTek.GetStrRob("p-procpvo")
            txtProcPvo.Text = "90"
        End If
        chCenaOdSur.Text = resTek.GetStrRob("p-cena_od_surov")
        ' For CALNOREL, pricing from raw materials is on by default, even while the box is hidden.
        If KojaFirma = "CALNOREL" Then
            chCenaOdSur.Checked = True
        End If
        ' Hidden even when preset to checked; its value is still read in IzvrsiPrikaz.
        chCenaOdSur.Visible = False
        lblCenaOdSur.SendToBack()

        chGrpPoPodg.Text = resTek.GetStrRob("p-prik_popodg")

        ' Both lists come from the same stored procedure with a different sifra_za argument: "2"
        ' for lstTipDokNab and "1" for lstTipDokProd.
        lstTipDokNab.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "2")
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokNab.Height = 150
        lstTipDokNab.Width = 200
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        ' The scheme field stays hidden until chVrSpor is checked; unchecking chVrSpor also clears
        ' its text.
        lblSemaFix.Visible = False
        txtSemaFix.Visible = False

        ' Runs last, after every control has been created and placed, to give the inputs short,
        ' distinct control names.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()

        txtOrgEdZal.Name = "tOrgEdZal"
        txtOrgEd.Name = "tOrgEd"
        txtOrgEdPvo.Name = "tOrgEdPvo"
        txtBrDok.Name = "tBrDok"
        txtBrDokDo.Name = "tBrDokDo"
        txtTipDok.Name = "tTipDok"
        txtTipDokTros.Name = "tTipDokTros"
        txtTipDokTros2.Name = "tTipDokTros2"
        txtPrikazi.Name = "tPrikazi"
        txtKolkuMesta.Name = "tKolkuMesta"
        chStavki.Name = "cStavki"
        chVrSpor.Name = "cVrSpor"
        chPodrPoDat.Name = "cPodrPoDat"
        chNedProd.Name = "cNedProd"
        chDnPlan.Name = "cDnPlan"
        txtProcPvo.Name = "tProcPvo"
        txtTDPvo2.Name = "tTDPvo2"
        optStandard.Name = "oStandard"
        optProsiren.Name = "oProsiren"
        chGrpPoPodg.Name = "cGrpPoPodg"
        txtSemaFix.Name = "tSemaFix"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        If sKojIzv = "PotrNorm" Then
            Return 590
        Else
            Return 590
        End If
    End Function

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    ''' <summary>
    ''' Focus goes to the first field of the layout: the stock org unit in TekPvo and the production
    ''' org unit in the other modes. NaknPoPotv repeats this after each run.
    ''' </summary>
    Private Sub DefKontrola()
        If sKojIzv <> "TekPvo" Then
            Me.ActiveControl = txtOrgEdPvo
        Else
            Me.ActiveControl = txtOrgEdZal
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Each Checked value is compared with this True local, so each flag changes only when its
        ' box is checked.
        Dim Da As Boolean = True
        Dim DatumOd As String = ""
        Dim DatumDo As String = ""
        Dim VrSpor As DaNe = DaNe.Ne
        Dim Podreduvanje As Podreduvanje = Podreduvanje.Nema
        Dim Stavki As DaNe = DaNe.Ne
        Dim NedProd As DaNe = DaNe.Ne
        Dim DnPlan As DaNe = DaNe.Ne
        Dim ProcPvo As Decimal = 0
        Dim Prosiren As DaNe = DaNe.Da
        Dim GrupirajPo As GrupirajPo = GrupirajPo.PoNisto
        Dim CenOdSur As DaNe = DaNe.Ne
        Dim sTipDokProd As String
        Dim sTipDokNab As String
        Dim GrpPoPodg As DaNe = DaNe.Ne
        Dim SemaFix As DaNe = DaNe.Ne
        Dim SemaFixTxt As String = ""
        Dim GrbjPoDat As DaNe = DaNe.Da

        ' The list captioned as consumption types (lstTipDokProd) feeds sTipDokNab, and the
        ' production-type list feeds sTipDokProd. The text fields are then appended to match.
        sTipDokNab = lstTipDokProd.DajCekiraniPoNovo
        sTipDokProd = lstTipDokNab.DajCekiraniPoNovo

        ' With chSite checked, both dates stay empty, so no date filter is sent. TekPvo ignores
        ' chSite and always sends its single start date.
        If sKojIzv <> "TekPvo" Then
            If chSite.Checked = False Then
                DatumOd = Konv.ObjVoStr(txtOd.Value)
                DatumDo = Konv.ObjVoStr(txtDo.Value)
            End If
        Else
            DatumOd = Konv.ObjVoStr(txtOd.Value)
            ' Sends the complement of the entered percentage; for example, 85 becomes 15, and an
            ' empty field converts to 0, giving 100.
            ProcPvo = 100 - Konv.ObjVoDec(txtProcPvo.Text)
        End If

        If chVrSpor.Checked = Da Then VrSpor = DaNe.Da
        If chPodrPoDat.Checked = Da Then Podreduvanje = Podreduvanje.PoDatNal
        If chStavki.Checked = Da Then Stavki = DaNe.Da
        If chNedProd.Checked = Da Then NedProd = DaNe.Da
        If chDnPlan.Checked = Da Then DnPlan = DaNe.Da
        If optProsiren.Checked = Da Then Prosiren = DaNe.Ne

        If chGrpPoArt.Checked = Da Then
            GrupirajPo = GrupirajPo.PoArtkl
        End If
        If chCenaOdSur.Checked = Da Then
            CenOdSur = DaNe.Da
        End If
        ' The Validated handlers clear the text codes when the list has checks and uncheck the
        ' list when a code is typed, so normally only one source fills each string.
        If txtTipDokTros.Text <> "" Then
            sTipDokNab = sTipDokNab & txtTipDokTros.Text.Trim
        End If
        ' The second code is joined with a comma only if something came before it. For example,
        ' "5" and "7" give "5,7", and only "7" gives "7".
        If txtTipDokTros2.Text <> "" Then
            If sTipDokNab <> "" Then
                sTipDokNab = sTipDokNab & "," & txtTipDokTros2.Text.Trim
            Else
                sTipDokNab = txtTipDokTros2.Text.Trim
            End If
        End If
        If txtTipDok.Text <> "" Then
            sTipDokProd = sTipDokProd & txtTipDok.Text.Trim
        End If
        If txtTDPvo2.Text <> "" Then
            If sTipDokProd <> "" Then
                sTipDokProd = sTipDokProd & "," & txtTDPvo2.Text.Trim
            Else
                sTipDokProd = txtTDPvo2.Text.Trim
            End If
        End If
        If chGrpPoPodg.Checked = Da Then GrpPoPodg = DaNe.Da

        If ProizvFixTrosUsl = "N" Then
            SemaFix = DaNe.Da
            SemaFixTxt = txtSemaFix.Text.Trim
        End If
        ' GrbjPoDat stays Da unless the document-date box is checked, even while that box is
        ' hidden.
        If chPoDatumDok.Checked Then
            GrbjPoDat = DaNe.Ne
        End If
        ' PotrSur passes the raw text fields, and only PotrNorm uses the joined type lists and
        ' most flags. TekPvo passes ProcPvo and the stock unit, and any other mode gets the
        ' production report with Prosiren.
        If sKojIzv = "PotrSur" Then
            IzvMater.PotrSur(KadeIzv, txtOrgEd.Text, txtOrgEdPvo.Text, DatumOd, DatumDo, txtTipDokTros.Text, txtTipDok.Text, txtBrDok.Text, txtBrDokDo.Text.Trim, txtPrikazi.Text, Stavki, txtProekt.Text, txtSifArt.Text)
        ElseIf sKojIzv = "PotrNorm" Then

            IzvProizvodstvo.PotrosPoNorm(KadeIzv, txtOrgEd.Text.Trim, txtOrgEdPvo.Text.Trim, DatumOd, DatumDo, txtBrDok.Text.Trim, txtBrDokDo.Text.Trim, VrSpor, Podreduvanje, sTipDokNab, sTipDokProd, GrupirajPo, CenOdSur, GrpPoPodg, SemaFix, SemaFixTxt, GrbjPoDat, txtSifArt.Text.Trim, txtPodg.Text.Trim, txtGr.Text.Trim)
        ElseIf sKojIzv = "TekPvo" Then
            IzvProizvodstvo.PvoVoTek(KadeIzv, txtOrgEd.Text, txtOrgEdZal.Text, DatumOd, txtBrDok.Text, txtBrDokDo.Text, NedProd, DnPlan, txtKolkuMesta.Text, txtOrgEdPvo.Text, ProcPvo)
        Else
            IzvMater.PregPvoPoRabNal(KadeIzv, txtTipDok.Text, txtTDPvo2.Text, txtTipDokTros.Text, txtOrgEdPvo.Text, txtOrgEd.Text, txtBrDok.Text, txtBrDokDo.Text, DatumOd, DatumDo, Prosiren)
        End If
    End Sub
    ''' <summary>
    ''' Either date change clears "all dates", so the range the user enters is actually sent.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, _
        txtDo.ValueChanged
        chSite.Checked = False
    End Sub
    ''' <summary>
    ''' Unchecking hides the detailed options and clears the ones that change grouping, so hidden
    ''' boxes do not silently shape the report. chCenaOdSur is only hidden, so its value (checked
    ''' for CALNOREL) is still sent.
    ''' </summary>
    Private Sub chVrSpor_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVrSpor.CheckStateChanged
        Dim Da As Boolean = True
        If chVrSpor.Checked = Da Then
            chPoDatumDok.Visible = True
            chPoDatumRabNal.Visible = True
            chPodrPoDat.Visible = True
            chGrpPoArt.Visible = True
            chCenaOdSur.Visible = True
            ' Paired with chGrpPoPodg_CheckedChanged: checking either box clears the other, so
            ' subgroup grouping and the detailed options are never both on.
            chGrpPoPodg.Checked = False
            txtSemaFix.Visible = True
            lblSemaFix.Visible = True
        Else
            chPoDatumDok.Visible = False
            chPoDatumRabNal.Visible = False
            chPodrPoDat.Checked = False
            chPodrPoDat.Visible = False
            chGrpPoArt.Checked = False
            chGrpPoArt.Visible = False
            chCenaOdSur.Visible = False

            txtSemaFix.Text = ""
            txtSemaFix.Visible = False
            lblSemaFix.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Clearing chVrSpor here fires its handler, which hides the detailed options and clears the
    ''' grouping boxes.
    ''' </summary>
    Private Sub chGrpPoPodg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpPoPodg.CheckedChanged
        Dim Da As Boolean = True
        If chGrpPoPodg.Checked = Da Then
            chVrSpor.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' NedProd and DnPlan exclude each other. The cleared box's handler sees False and does
    ''' nothing, so the pair does not loop.
    ''' </summary>
    Private Sub chNedProd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNedProd.CheckedChanged
        Dim Da As Boolean = True
        If chNedProd.Checked = Da Then
            chDnPlan.Checked = False
        End If
    End Sub

    Private Sub chdnplan_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDnPlan.CheckedChanged
        Dim Da As Boolean = True
        If chDnPlan.Checked = Da Then
            chNedProd.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Grouping by article and sorting by date exclude each other. Both boxes can still be left
    ''' unchecked.
    ''' </summary>
    Private Sub chGrpPoArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpPoArt.CheckedChanged
        Dim Da As Boolean = True
        If chGrpPoArt.Checked = Da Then
            chPodrPoDat.Checked = False
        End If
    End Sub
    Private Sub chPodrPoDat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPodrPoDat.CheckedChanged
        Dim Da As Boolean = True
        If chPodrPoDat.Checked = Da Then
            chGrpPoArt.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Works like a radio pair, except that unchecking one does not check the other.
    ''' chPoDatumRabNal starts checked.
    ''' </summary>
    Private Sub chPoDatumDok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDatumDok.CheckedChanged
        Dim Da As Boolean = True
        If chPoDatumDok.Checked = Da Then
            chPoDatumRabNal.Checked = False
        End If
    End Sub

    Private Sub chPoDatumRabNal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDatumRabNal.CheckedChanged
        Dim Da As Boolean = True
        If chPoDatumRabNal.Checked = Da Then
            chPoDatumDok.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' When production types are checked in the list on leaving it, the two single-code production
    ''' fields are cleared so the codes are not combined with the list.
    ''' </summary>
    Private Sub lstTipDokNab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokNab.Validated
        Dim Da As Boolean = True
        If lstTipDokNab.DaliECekirano = Da Then
            txtTipDok.Text = ""
            txtTDPvo2.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Checked consumption types likewise clear the two consumption text fields.
    ''' </summary>
    Private Sub lstTipDokProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokProd.Validated
        Dim Da As Boolean = True
        If lstTipDokProd.DaliECekirano = Da Then
            txtTipDokTros.Text = ""
            txtTipDokTros2.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A typed production code unchecks the whole production-type list, the reverse of
    ''' lstTipDokNab_Validated.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        If txtTipDok.Text <> "" Then
            lstTipDokNab.Decekiraj()
        End If
    End Sub
    Private Sub txtTDPvo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDPvo2.Validated
        If txtTDPvo2.Text <> "" Then
            lstTipDokNab.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' A typed consumption code unchecks the whole consumption-type list.
    ''' </summary>
    Private Sub txtTipDokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDokTros.Validated
        If txtTipDokTros.Text <> "" Then
            lstTipDokProd.Decekiraj()
        End If
    End Sub
    Private Sub txtTipDokTros2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDokTros2.Validated
        If txtTipDokTros2.Text <> "" Then
            lstTipDokProd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Selects the report mode. Layout, defaults and the run all read it, so set it before the form
    ''' is shown.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' s(16) holds indexes 0 to 16: seventeen resource keys, returned in this order.
        Dim s(16) As String
        s(0) = "a-proiz"
        s(1) = "a-otv-rabnal"
        s(2) = "a-treb-proiz"
        s(3) = "a-priem-proiz"
        s(4) = "a-anal_rabnal"
        s(5) = "a-pec_rabnal"
        s(6) = "a-potr_sur"
        s(7) = "-"
        s(8) = "a-sostav"
        s(9) = "a-pr_sostav"
        s(10) = "a-semi_fix"
        s(11) = "a-plan_pvosur"
        s(12) = "a-potr_repro"
        s(13) = "a-pvopo_rabnal"
        s(14) = "a-pregl_fixtros"
        s(15) = "a-potr_norm"
        s(16) = "a-proizv_votek"

        Return s
    End Function

End Class
