' Builds and runs one of several stock, sales and purchase report parameter screens; the string in
' sKojIzv (set through KojIzv) picks which report. NacrtajEkran branches on that string to lay out
' the left and right panels and decide which inputs exist. DrugoLoad then fills defaults and the
' document-type lists. IzvrsiPrikaz reads the controls plus the article filter from the PU popup
' and passes them to the matching IzvDM5 routine. Because layout depends on sKojIzv, KojIzv must
' be assigned before NacrtajEkran runs, or the screen is drawn for the purchase report ("").
Option Explicit On 

Public Class PodgPrometDM5

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Comma-separated document-type codes from the parameters; DrugoLoad pre-checks these in
    ''' lstTipDokNab.
    ''' </summary>
    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    ''' <summary>
    ''' Same idea for sales document types, pre-checked in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' Trimmed and padded to 10 characters so every Substring(n, 1) read in NacrtajEkran (n from 1
    ''' to 7) stays in range even when the parameter is short or empty.
    ''' </summary>
    Private bPrikCTAB As String = TekParam.ZemiStr("akt_ctab_a").Trim.PadRight(10)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, False)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblPrikPoObj As New Label
    Private WithEvents chPrikPoObj As New OpstCheckBox
    Private lblTipDokNab As New Label
    Private lstTipDokNab As New OpstChkListBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblPrikArt As New Label
    Private WithEvents chPrikArt As New OpstCheckBox
    Private lblFlat As New Label
    Private WithEvents chFlat As New OpstCheckBox
    Private lblEK5 As New Label
    Private WithEvents chEK5 As New OpstCheckBox
    Private lblPrethGod As New Label
    Private WithEvents chPrethGod As New OpstCheckBox

    'layout
    Private lblLayout As New Label
    Private lblImeLayout As New Label
    Private WithEvents txtLayout As New TugaSifra("LayOut", 4, lblImeLayout, Nothing, True)
    Private lblLayoutE As New Label
    Private lblImeLayoute As New Label
    Private WithEvents txtLayoutE As New TugaSifra("LayOutUnit", 4, lblImeLayoute, Nothing, True)
    Private lblTipArtZ As New Label
    Private lblImeTipArtZ As New Label
    Private WithEvents txtTipArtZ As New TugaSifra("TipArtZal", 4, lblImeTipArtZ, Nothing, True)
    Private lblStatusArt As New Label
    Private WithEvents txtStatusArt As New OpstTextBox
    Private lblPatMan As New Label
    Private lblImePatMan As New Label
    Private WithEvents txtPatMan As New TugaSifra("Patnici", 4, lblImePatMan, Nothing, True)
    Private lblPatRef As New Label
    Private lblImePatRef As New Label
    Private WithEvents txtPatRef As New TugaSifra("Patnici", 4, lblImePatRef, Nothing, True)
    Private lblDetalna As New Label
    Private WithEvents chDetalna As New OpstCheckBox
    Private lblSamoNulaZal As New Label
    Private WithEvents chSamoNulaZal As New OpstCheckBox
    Private lblbtnArt As New Label
    Private WithEvents btnArt As New System.Windows.Forms.Button
    ''' <summary>
    ''' Popup holding extra article filters. Each a* flag is set to False in NacrtajEkran when the
    ''' main form supplies that field itself, and IzvrsiPrikaz overwrites the matching AFLT members
    ''' with the main form's values.
    ''' </summary>
    Private PU As New NasPanelPopUpArtikli
    Private lblOrgKoloni As New Label
    Private WithEvents chOrgKoloni As New OpstCheckBox
    Private lblKoef As New Label
    Private WithEvents txtKoef As New NumTextBox
    Private grboxPoMes As New GroupBox
    Private optPoMes As New OpstRadioButton
    Private optPoNed As New OpstRadioButton
    Private grboxGrup As New GroupBox
    Private optDobLayBrand As New OpstRadioButton
    Private optLayDobBrand As New OpstRadioButton
    Private optPoArt As New OpstRadioButton
    Private optPoBrend As New OpstRadioButton
    Private optPoDob As New OpstRadioButton
    Private optPoLayOut As New OpstRadioButton

    Private optEKSS_Art As New OpstRadioButton
    Private optEKSS_WG As New OpstRadioButton
    Private optEKSS_WB As New OpstRadioButton
    Private optEKSS_WU As New OpstRadioButton
    Private optEKSS_Mes As New OpstRadioButton
    Private optEKSS_Quama As New OpstRadioButton
    Private optEKSS_Summary As New OpstRadioButton

    Private lblSmetki As New Label
    Private chkSmetki As New OpstCheckBox

    ''' <summary>
    ''' Report selector; empty means the purchase-by-supplier report handled in the final Else of
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Controls are placed in flow order: each DodPole* call adds below the previous one. Inserting
    ''' or reordering calls therefore shifts everything after them.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        ' PRARTLST gets the detail checkbox and ZALDOM the zero-stock checkbox. OPTZAL, EKSS,
        ' PRODART and UCDOBSINT get neither, and every other report, including UCDOB and "", gets
        ' chPrikArt.
        If sKojIzv = "PRARTLST" Then
            DodPoleMe("prazen", 12, lblDetalna, chDetalna)
        ElseIf sKojIzv = "ZALDOM" Then
            DodPoleMe("prazen", 12, lblSamoNulaZal, chSamoNulaZal)
        ElseIf sKojIzv = "OPTZAL" Then
        ElseIf sKojIzv = "EKSS" Then
        ElseIf sKojIzv = "PRODART" Then
        ElseIf sKojIzv = "UCDOBSINT" Then
        Else
            DodPoleMe("prazen", 12, lblPrikArt, chPrikArt)
        End If
        ' UCDOB lands in the Else above, so chPrikArt exists on its screen and starts checked.
        If sKojIzv = "UCDOB" Then
            chPrikArt.Checked = True
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-OE"), 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        Dim bPrethDod As Boolean
        ' OPTZAL is the only report without the per-org-unit option, and its IzvDM5 call does not
        ' receive chPrikPoObj.
        If sKojIzv <> "OPTZAL" Then
            DodPoleMe("prazen", 15, lblPrikPoObj, chPrikPoObj)
            chPrikPoObj.Text = resTek.GetStrRob("p-po_orged")
            chPrikPoObj.Width += 50
        End If
        ' Each report owns one character of bPrikCTAB; "D" there enables the org-unit-columns
        ' checkbox. For example, for PRODART a padded value whose character 2 is "D" shows
        ' chOrgKoloni, while any other character leaves it off. Character 0 is not read here.
        bPrethDod = False
        If sKojIzv = "PROD" Then
            If bPrikCTAB.Substring(1, 1) = "D" Then bPrethDod = True
        ElseIf sKojIzv = "PRODART" Then
            If bPrikCTAB.Substring(2, 1) = "D" Then bPrethDod = True
        ElseIf sKojIzv = "PRARTLST" Then
            If bPrikCTAB.Substring(3, 1) = "D" Then bPrethDod = True
        ElseIf sKojIzv = "ZALDOM" Then
            If bPrikCTAB.Substring(4, 1) = "D" Then bPrethDod = True
        ElseIf sKojIzv = "UCDOB" Then
            If bPrikCTAB.Substring(5, 1) = "D" Then bPrethDod = True
        ElseIf sKojIzv = "UCDOBSINT" Then
            If bPrikCTAB.Substring(6, 1) = "D" Then bPrethDod = True
        Else
            If bPrikCTAB.Substring(7, 1) = "D" Then bPrethDod = True
        End If
        If bPrethDod Then
            DodPoleMe("prazen", 18, lblOrgKoloni, chOrgKoloni)
            chOrgKoloni.Text = resTek.GetStrRob("p-orged_pokol")
        End If

        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' EKSS has no chSite on screen, but its IzvDM5 call still receives chSite.Checked.
        If sKojIzv <> "EKSS" Then
            DodPoleMe("prazen", 10, lblch, chSite)
        End If
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        PU.aArtOd = False
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        PU.aArtDo = False
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-dobavuvac"), 6, lblDob, txtDob, lblImeDob, 15)
        ' For the purchase report ("") the popup keeps its own supplier field active, and
        ' IzvrsiPrikaz does not copy txtDob into iaflt.Dobavuvac for that report.
        If sKojIzv <> "" Then PU.aDobavuvac = False
        ' UCDOB gets layout, layout unit and article type, while UCDOBSINT gets only layout unit
        ' and article type.
        If sKojIzv = "UCDOB" OrElse sKojIzv = "UCDOBSINT" Then
            If sKojIzv = "UCDOB" Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-layout"), 4, lblLayout, txtLayout, lblImeLayout, 15)
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("layout-unit"), 4, lblLayoutE, txtLayoutE, lblImeLayoute, 15)
            PU.aLayOutUnit = False
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("tipart-zazal"), 4, lblTipArtZ, txtTipArtZ, lblImeTipArtZ, 15)
        ElseIf sKojIzv = "PRARTLST" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-art"), 3, lblPatMan, txtPatMan, lblImePatMan, 9)
            PU.aPatMan = False
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("ref-art"), 3, lblPatRef, txtPatRef, lblImePatRef, 9)
            PU.aPatRef = False
            DodPoleMe(AltIm.NajdiOpcImeMaska("status"), 2, lblStatusArt, txtStatusArt)
        ElseIf sKojIzv = "ZALDOM" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-art"), 3, lblPatMan, txtPatMan, lblImePatMan, 9)
            PU.aPatMan = False
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("ref-art"), 3, lblPatRef, txtPatRef, lblImePatRef, 9)
            PU.aPatRef = False
        End If
        ' The empty label only reserves a row; its Top becomes the button's Y position.
        DodLabelaMe("prazen", lblbtnArt)
        lblbtnArt.AutoSize = True
        DodajCMDArt(lblbtnArt.Top)
        ZavrsiNovBezGroup()

        ' Each radio group is created in pnlLev, then moved to 30 px below the button row so it
        ' does not overlap the button, which sits directly on the form.
        If sKojIzv = "UCDOB" Then
            NovGroupRadio(grboxGrup, pnlLev, "p-prikaz_po")
            DodPoleRadio("lay-dob-brand", optLayDobBrand)
            DodPoleRadio("dob-lay-brand", optDobLayBrand)

            optLayDobBrand.Checked = True
            NadoluTek(0.5)
            DodPole("prazen", 2, lblFlat, chFlat)
            lblFlat.Text = "Flat format"
            lblFlat.AutoSize = True
            ' The flat-format checkbox is aligned with the radio buttons, and its label is placed
            ' 3 px to its right.
            chFlat.Left = optLayDobBrand.Left
            lblFlat.Left = chFlat.Left + chFlat.Width + 3
            ZavrsiGroupRadio(190)
            Me.grboxGrup.Top = lblbtnArt.Top + lblbtnArt.Height + 30
        ElseIf sKojIzv = "ZALDOM" OrElse sKojIzv = "" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleMe("prazen", 2, lblEK5, chEK5)
            lblEK5.Text = "EK5"
            lblEK5.AutoSize = True
            lblEK5.Left = chEK5.Left - 50
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "UCDOBSINT" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleMe("prazen", 2, lblPrethGod, chPrethGod)
            lblPrethGod.Text = resTek.GetStrRob("spor-preth-god")
            lblPrethGod.AutoSize = True
            lblPrethGod.Left = lblOrgEd.Left
            chPrethGod.Left += 30
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "PRODART" Then
            NovGroupRadio(grboxGrup, pnlLev, "p-prikaz_po")
            DodPoleRadio("meni-art", optPoArt)
            DodPoleRadio("dm-brend", optPoBrend)
            DodPoleRadio("m-dobavuvac", optPoDob)
            DodPoleRadio("layout-unit", optPoLayOut)
            optPoArt.Checked = True
            ZavrsiGroupRadio(190)
            Me.grboxGrup.Top = lblbtnArt.Top + lblbtnArt.Height + 30
        ElseIf sKojIzv = "EKSS" Then
            NovGroupRadio(grboxGrup, pnlLev, "p-prikaz_po")
            DodPoleRadio("ekss-art-analiza", optEKSS_Art)
            DodPoleRadio("ekss-wg-analiza", optEKSS_WG)
            DodPoleRadio("ekss-wb-analiza", optEKSS_WB)
            DodPoleRadio("ekss-wu-analiza", optEKSS_WU)
            DodPoleRadio("ekss-meseci", optEKSS_Mes)
            DodPoleRadio("ekss-analiza", optEKSS_Quama)
            DodPoleRadio("ekss-summary", optEKSS_Summary)
            ' The first option is the default. It leaves cTipQuama empty in IzvrsiPrikaz, since no
            ' ElseIf there matches optEKSS_Art.
            optEKSS_Art.Checked = True
            ZavrsiGroupRadio(190)
            Me.grboxGrup.Top = lblbtnArt.Top + lblbtnArt.Height + 30
        End If
        NovContainer(Me.pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)
        ' The purchase report lists purchase document types, and every other report lists sales
        ' (output) types. IzvrsiPrikaz reads sTip and sTipProd to match this.
        If sKojIzv = "" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-tipdok_vl"), 16, lblTipDokNab, lstTipDokNab)
        Else
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        End If
        NadoluTekMe(5)
        If sKojIzv = "OPTZAL" Then
            NadoluTekMe(2)
            DodPoleMe("p-koef", 5, lblKoef, txtKoef)
            ' Coefficient defaults to 1 and is converted with Konv.TxtVoDec when the report runs.
            txtKoef.Text = "1"
            NovGroupRadio(grboxPoMes, pnlDesen, "p-prikaz_po")
            DodPoleRadio("m-nedela", optPoNed)
            DodPoleRadio("p-mesec", optPoMes)
            ' Weekly is the default; IzvrsiPrikaz sends "N" for it and "M" for monthly.
            optPoNed.Checked = True
            ZavrsiGroupRadio(190)
            ' The period group is placed 20 px below the coefficient box rather than in flow
            ' order.
            Me.grboxPoMes.Top = txtKoef.Top + 20

        ElseIf sKojIzv = "PRARTLST" Then
            NadoluTekMe(2)
            DodPoleMe("broj-smetki", 5, lblSmetki, chkSmetki)
        End If
        ZavrsiNovBezGroup()

        PU.Nacrtaj(5, 50)


        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after layout. Controls that were not placed on screen are still configured here, which
    ''' is harmless because they exist as fields.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Assigning txtOd fires txtOd_ValueChanged, which leaves chSite unchecked at start.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        chPrikArt.Text = resTek.GetStrRob("meni-art")
        ' Both lists come from the same procedure. The "sifra_za" argument "2" yields the purchase
        ' types and "1" the sales types, and each is then checked from its configured list.
        lstTipDokNab.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "2")
        lstTipDokNab.Height = 150
        lstTipDokNab.Width = 200
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstTipDokNab.CekirajOdLista(sTipDokNab)
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        chDetalna.Text = resTek.GetStrRob("p-detalno")
        ' Only for ZALDOM is chSite forced off and hidden, so its date range is always used.
        If sKojIzv = "ZALDOM" Then
            chSite.Checked = False
            chSite.Visible = False
        End If
        chSamoNulaZal.Text = resTek.GetStrRob("p-basnula")
        grpKadePrikazi.Visible = False
    End Sub

    ''' <summary>
    ''' The button is added to the form itself, not to a panel, at a fixed X of 40 and the given Y.
    ''' </summary>
    Private Sub DodajCMDArt(ByVal wYKoor As Integer)
        btnArt.Size = New Size(200, 40)
        btnArt.Location = New Point(40, wYKoor)
        btnArt.Text = resTek.GetStrRob("dod-filt-art")
        Me.Controls.Add(btnArt)
    End Sub

    ''' <summary>
    ''' After the popup closes, the button caption shows whether any popup filter is active.
    ''' </summary>
    Private Sub btnArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArt.Click
        PU.ShowDialog()
        SrediImeBtn(PU.ImaNekojFilter)
    End Sub

    ''' <summary>
    ''' Strips every "*" and leading space before optionally re-prefixing, so repeated calls never
    ''' stack markers. For example, "*  Filter" becomes "Filter", then "*  Filter" again if a filter
    ''' is set, or stays "Filter" if none is.
    ''' </summary>
    Private Sub SrediImeBtn(ByVal wImaNekojFilter As Boolean)
        Dim wIme As String = btnArt.Text.Replace("*", "").TrimStart()
        If wImaNekojFilter Then wIme = "*  " & wIme
        btnArt.Text = wIme
    End Sub

    ''' <summary>
    ''' Org unit and org unit group are mutually exclusive: filling one clears the other and its
    ''' name label. Clearing this one only blanks its own name.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        Else
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirror of txtGOrgEd_Validated for the single org unit field.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        Else
            lblImeOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the org unit field, as on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' bImaFilt is always True, so each "Checked = bImaFilt" test is simply a checked test. The
    ''' report kind defaults to PoKomintent, becomes PoArtikl when chPrikArt is checked, and for
    ''' PRARTLST becomes Detalen when chDetalna is checked, which takes precedence.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bImaFilt As Boolean = True
        Dim iaflt As NasPanelPopUpArtikli.AFLTStru
        Dim sDo, sOd As String
        Dim sTip, sTipProd As String
        Dim kakovRep As KakovReport = KakovReport.PoKomintent
        ' Defaults to Da and turns to Ne only when the zero-stock box is unchecked; only
        ' ZalihiDomet receives it.
        Dim DaNeSamoNulZal As DaNe = DaNe.Da
        sTip = lstTipDokNab.DajCekiraniPoNovo
        sTipProd = lstTipDokProd.DajCekiraniPoNovo
        Dim cMesPod As String = "N"
        If optPoMes.Checked Then cMesPod = "M"
        If chSite.Checked = False Then
            sOd = txtOd.Value.ToString
            sDo = txtDo.Value.ToString
        End If
        Dim cSmetki As String = "N"
        If chkSmetki.Checked Then cSmetki = "D"


        If chPrikArt.Checked = bImaFilt Then kakovRep = KakovReport.PoArtikl
        If sKojIzv = "PRARTLST" Then
            If chDetalna.Checked = bImaFilt Then
                kakovRep = KakovReport.Detalen
            End If
        End If
        If chSamoNulaZal.Checked = False Then
            DaNeSamoNulZal = DaNe.Ne
        End If
        ' Take the popup's filter struct first, then overwrite the article range and the
        ' report-specific fields with the main-form values.
        iaflt = PU.DajAFLT
        iaflt.ArtOd = txtArtOd.Text.Trim
        iaflt.ArtDo = txtArtDo.Text.Trim
        ' Every branch passes "G" first and the raw (untrimmed) textbox values as separate
        ' arguments, alongside the trimmed copies placed in iaflt.
        If sKojIzv = "PROD" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            IzvDM5.ProdazbaPoDob("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, kakovRep, txtGOrgEd.Text, chPrikPoObj.Checked, iaflt, chOrgKoloni.Checked)
        ElseIf sKojIzv = "PRODART" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            IzvDM5.ProdazbaPoArt("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtGOrgEd.Text, chPrikPoObj.Checked, iaflt, chOrgKoloni.Checked, optPoBrend.Checked, optPoDob.Checked, optPoLayOut.Checked)
        ElseIf sKojIzv = "PRARTLST" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            iaflt.PatMan = txtPatMan.Text.Trim
            iaflt.PatRef = txtPatRef.Text.Trim
            IzvDM5.ProdArtLista("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtPatMan.Text, txtPatRef.Text, txtStatusArt.Text.Trim, kakovRep, txtGOrgEd.Text, chPrikPoObj.Checked,
                iaflt, chOrgKoloni.Checked, cSmetki)
        ElseIf sKojIzv = "ZALDOM" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            iaflt.PatMan = txtPatMan.Text.Trim
            iaflt.PatRef = txtPatRef.Text.Trim
            IzvDM5.ZalihiDomet("G", txtOd.Value, txtDo.Value, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtPatMan.Text, txtPatRef.Text, DaNeSamoNulZal, txtGOrgEd.Text, chPrikPoObj.Checked,
                iaflt, chOrgKoloni.Checked, chEK5.Checked)
        ElseIf sKojIzv = "UCDOB" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            iaflt.LayOutUnit = txtLayoutE.Text.Trim
            IzvDM5.UcesDobLayout("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtLayout.Text, txtLayoutE.Text, txtTipArtZ.Text, txtGOrgEd.Text, chPrikPoObj.Checked, iaflt, chOrgKoloni.Checked, chPrikArt.Checked,
                optDobLayBrand.Checked, chFlat.Checked)
        ElseIf sKojIzv = "UCDOBSINT" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            iaflt.LayOutUnit = txtLayoutE.Text.Trim
            IzvDM5.UcesDobLayoutSint("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtLayoutE.Text, txtTipArtZ.Text, txtGOrgEd.Text, chPrikPoObj.Checked,
                iaflt, chOrgKoloni.Checked, chPrethGod.Checked)
        ElseIf sKojIzv = "OPTZAL" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            iaflt.PatMan = txtPatMan.Text.Trim
            iaflt.PatRef = txtPatRef.Text.Trim
            IzvDM5.OptZal("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtOrgEd.Text,
                sTipProd, txtPatMan.Text, txtPatRef.Text, txtStatusArt.Text.Trim, kakovRep, txtGOrgEd.Text, iaflt, Konv.TxtVoDec(txtKoef.Text), cMesPod)
        ElseIf sKojIzv = "EKSS" Then
            iaflt.Dobavuvac = txtDob.Text.Trim
            ' Except in monthly mode, the range must fall within a single calendar year with From
            ' not after To. Otherwise a message is shown and no report runs.
            If optEKSS_Mes.Checked = False Then
                If txtOd.Value.Year <> txtDo.Value.Year OrElse txtOd.Value > txtDo.Value Then
                    MsgBox("Nedozvoljen opseg datuma")
                    Return
                End If
            End If
            Dim dPrvServis As Date
            dPrvServis = DatVre.PrvDatumGod(txtOd.Value)
            ' dPoslServis applies PrvDatumGod to the day before dPrvServis, which places it in the
            ' year preceding txtOd's year.
            Dim dPoslServis As Date = DatVre.PrvDatumGod(dPrvServis.AddDays(-1))
            ' Comparison period shifted back 12 months. For example, 15 Mar 2024 to 31 May 2024
            ' becomes 15 Mar 2023 to 31 May 2023, and 29 Feb 2024 becomes 28 Feb 2023 because
            ' AddMonths clamps to the month's last day.
            Dim dOd As Date = txtOd.Value.AddMonths(-12)
            Dim dDo As Date = txtDo.Value.AddMonths(-12)
            Dim cTipQuama As String = ""
            If optEKSS_WG.Checked Then
                cTipQuama = "WG"
            ElseIf optEKSS_WB.Checked Then
                cTipQuama = "WB"
            ElseIf optEKSS_WU.Checked Then
                cTipQuama = "WU"
            ElseIf optEKSS_Mes.Checked Then
                cTipQuama = "mes"
            ElseIf optEKSS_Quama.Checked Then
                cTipQuama = "quama"
            ElseIf optEKSS_Summary.Checked Then
                cTipQuama = "summary"
            End If

            IzvDM5.ProdazbaEKSS("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTipProd, txtGOrgEd.Text, chPrikPoObj.Checked, iaflt, chOrgKoloni.Checked,
                dPrvServis, dPoslServis, dOd, dDo, cTipQuama)
        Else
            ' Purchase report: the only branch that uses the purchase document types (sTip)
            ' instead of sTipProd.
            IzvDM5.NabPoDob("G", txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, txtDob.Text,
                txtOrgEd.Text, sTip, kakovRep, txtGOrgEd.Text, chPrikPoObj.Checked, iaflt, chOrgKoloni.Checked, chEK5.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite, so the typed range is sent with chSite.Checked False.
    ''' </summary>
    Private Sub txtOd_ValueChanged(sender As Object, e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' On every repaint, the visible document-type list is re-checked from its remembered state
    ''' before the base painting runs.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        If sKojIzv = "" Then
            lstTipDokNab.CekirajPoZapameteno()
        Else
            lstTipDokProd.CekirajPoZapameteno()
        End If
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' chOrgKoloni and chPrikPoObj are coupled: columns per org unit require per-org-unit display.
    ''' Unchecking this box clears chOrgKoloni, and that handler does nothing on an uncheck, so the
    ''' two handlers cannot loop.
    ''' </summary>
    Private Sub chPrikPoObj_CheckedChanged(sender As Object, e As EventArgs) Handles chPrikPoObj.CheckedChanged
        If chPrikPoObj.Checked = False Then
            chOrgKoloni.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checking org-unit columns forces per-org-unit display on. Checking chPrikPoObj then triggers
    ''' no further change.
    ''' </summary>
    Private Sub chOrgKoloni_CheckedChanged(sender As Object, e As EventArgs) Handles chOrgKoloni.CheckedChanged
        If chOrgKoloni.Checked = True Then
            chPrikPoObj.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the screen is drawn, since NacrtajEkran, DrugoLoad, OnPaint and
    ''' IzvrsiPrikaz all branch on it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = Me.sKojIzv
        End Get
        Set(ByVal value As String)
            Me.sKojIzv = value
        End Set
    End Property
End Class
