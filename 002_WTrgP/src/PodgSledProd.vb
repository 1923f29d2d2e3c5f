' A report parameter form built on PodgOpst. NacrtajEkran lays out the filter fields on four tabs
' on the left and three check lists on the right, and DrugoLoad fills those lists and sets default
' dates and day counts. The three Validated handlers keep the single org-unit code, the org-unit
' group code and the org-unit check list mutually exclusive. Two popup panels store their picks in
' GrKupObj and GrArt. When IzvrsiPrikaz runs, it reads every input in a fixed order and passes
' them positionally to IzvKomerc.SledProdNedeli.
Partial Public Class PodgSledProd
     Inherits PodgOpst

    ''' <summary>
    ''' NacrtajEkran attaches this provider to the form, and only the five txtDrugo fields receive
    ''' it.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Holds the comma-separated TekParam.TipDokProd as an array. DrugoLoad uses it to pre-check
    ''' matching entries in lstTipDokProd.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Dim PrikVredn As String = Zemi.PrikVredn
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblRabDenMes As New System.Windows.Forms.Label
    Private txtRabDenMes As New NumTextBox("+0")
    Private lblRabDenPer As New System.Windows.Forms.Label
    Private txtRabDenPer As New NumTextBox("+0")
    Private optKolic As New OpstRadioButton
    Private optBKolic As New OpstRadioButton
    Private optZaedno As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    '' gi zemam od tekparam bidejki ke shtitam da ne mozam da gi stavam na null
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Set only by wPopUpKomint_VratiPodatoci. If that popup never returns data, IzvrsiPrikaz
    ''' passes it as Nothing.
    ''' </summary>
    Private GrKupObj As String
    Private lblGrKup As New System.Windows.Forms.Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    ''' <summary>
    ''' Set only by wPopUpArt_VratiPodatoci and passed last to SledProdNedeli. It stays Nothing
    ''' until the article popup returns.
    ''' </summary>
    Private GrArt As String
    Private lblGrArt As New System.Windows.Forms.Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private pnlGrArtKup As New System.Windows.Forms.Panel

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the fixed report title used by the base form.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return "SLEDEWE NA PRODA@BA PO NEDELI"

    End Function

    Protected Overrides Function ImeInterno() As String
        ' Joins modPrv.ImeNaUserot with "SledProd", so each user gets a different internal name.
        Return modPrv.ImeNaUserot + "SledProd"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Sets the form's general look and size before any container or tab is created, because
        ' the layout calls below build on it.
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Everything up to pnlDesen goes into the left panel: a tab strip of height 390 with the
        ' basic, division, other-filters and document-type tabs, in that order.
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 390)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        ' Each NovGroup or NovGroupRadio block is closed by its matching Zavrsi call before the
        ' next group starts, and the number passed sets the group width.
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' Gives the name label its own 30-wide row. DrugoLoad later sets its Left to match
        ' lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
      
        DodPole("p-vk_rabden", 3, lblRabDenMes, txtRabDenMes)
        DodPole("p-izm_rabden", 3, lblRabDenPer, txtRabDenPer)
        ZavrsiGroup(390)
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
        DodPoleRadio("p-kolicina", optKolic)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("kolkubrand"), optBKolic)
        ' Uses the same caption key as optKolic. DrugoLoad then appends optBKolic's caption so the
        ' two buttons read differently.
        DodPoleRadio("p-kolicina", optZaedno)
        ZavrsiGroupRadio(190)

        ' Adds the optional group button panel while the basic tab is still the current container.
        DodajPanelGrKupArt()
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)

        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        ZavrsiNovBezGroup()
        NovTabEden("meni-TD", MojTabDok, MojTabCel)
        NovContainer(MojTabDok)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        ' The right panel holds three stacked check lists: org units, regions and cities,
        ' separated by NadoluTekMe gaps.
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Private Sub DodajPanelGrKupArt()
        ' The panel is added straight to Me.Controls at a fixed point (210, 440) rather than
        ' through the layout helpers. DrugoLoad later resizes both buttons to 110x40 and recolours
        ' the panel, overriding the sizes and colour set here. After that, btnGrKup spans y 5–45
        ' and btnGrArt spans y 48–88, both inside the 90-high panel.
        If PrikGrKup = "D" Then
            btnGrArt.Size = New Size(35, 20)
            btnGrArt.Location = New Point(5, 48)
            btnGrKup.Size = New Size(35, 20)
            btnGrKup.Location = New Point(4, 5)
            With pnlGrArtKup
                .Size = New Size(130, 90)
                .Location = New Point(210, 440)
                .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                .BackColor = Color.FromArgb(214, 214, 231)
            End With
            Me.Controls.AddRange(New Control() {pnlGrArtKup})
        End If
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Starts focus on the single org-unit code, the first source IzvrsiPrikaz checks.
        Me.ActiveControl = txtOrgEd
        ' The start date defaults to the date PrvDatumMesec returns for Now. txtDo is left at
        ' whatever default its control provides.
        txtOd.Value = PrvDatumMesec(Now())
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lblImeSifraOd.Left = lblSifra.Left
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        IminjataPostavi()
        ' The list must be filled from sp_PodigniMatTipDok before CekirajOdLista runs, or there
        ' would be no items to pre-check from sTipDokProd.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        ' The monthly day count defaults to the days in txtOd's month minus 4. For a 31-day month
        ' that gives 27, and for a 28-day February it gives 24.
        txtRabDenMes.Text = Konv.ObjVoStr(Date.DaysInMonth(txtOd.Value.Year, txtOd.Value.Month) - 4)

        ' The period day count defaults to the day difference between txtOd and txtDo minus 2. For
        ' example, txtOd on the 1st and txtDo on the 31st give 30 − 2 = 28.
        txtRabDenPer.Text = Konv.ObjVoStr(DateDiff(DateInterval.Day, txtOd.Value, txtDo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 2)
        optKolic.Checked = True
        ' Makes optZaedno's caption "own caption / optBKolic caption", so the combined option
        ' reads as both.
        optZaedno.Text = optZaedno.Text + " / " + optBKolic.Text
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110
        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)

    End Sub
    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Hands the default brand code for txtBrandOd to UnvFunkcii.PostaviDefSifBrand.
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub
    ''' <summary>
    ''' Gives each input a fixed, distinct Name. For example, the two Komint range fields become
    ''' tSifraOd and tSifraDo, and the article division fields become tAPod1–tAPod5, so they never
    ''' clash with the customer tPod1–tPod5.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"

        txtDrugo1.Name = "tAPod1"
        txtDrugo2.Name = "tAPod2"
        txtDrugo3.Name = "tAPod3"
        txtDrugo4.Name = "tAPod4"
        txtDrugo5.Name = "tAPod5"

        txtNivo.Name = "tNivo"
        txtRabDenMes.Name = "tRabDenMes"
        txtRabDenPer.Name = "tRabDenPer"
        optKolic.Name = "oKolic"
        optBKolic.Name = "oBKolic"
        optZaedno.Name = "oZaedno"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function


    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to txtOrgEd, the same starting field DrugoLoad uses.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Always True. The comparisons below therefore reduce to testing whether the radio button
        ' is checked.
        Dim Gratis As Boolean = True
        Dim sodDatKnig As String
        Dim doDatKnig As String
        Dim sOE As String = ""
        Dim sOETozbir As String = ""
        Dim GrKup As String
        ' This local shadows the array field of the same name. From here on, sTipDokProd is the
        ' checked-list string returned by lstTipDokProd.
        Dim sTipDokProd As String

        sOETozbir = ""
        ' GrKup actually holds the checked cities, not customer groups. It is passed right after
        ' sReg.
        GrKup = lstGradovi.DajCekiraniPoNovo()
        Dim sReg As String
        sReg = lstReg.DajCekiraniPoNovo
        sTipDokProd = lstTipDokProd.DajCekiraniPoNovo
        ' DateDiff by month counts calendar-month boundaries, so at most one boundary is allowed.
        ' Jan 1 to Feb 28 gives 1 and runs, while Jan 31 to Mar 1 gives 2 and shows the "IstMesec"
        ' message without producing a report.
        If (DateDiff(DateInterval.Month, txtOd.Value, txtDo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 1 Then
            Msg.Por("IstMesec")
            Return
        End If
        ' Precedence is: the single org-unit code goes to sOE; otherwise the group code, loaded
        ' through BazaGrOrg, goes to sOETozbir; otherwise the checked lstOrgEd entries go to
        ' sOETozbir. If the group fails to load, sOETozbir stays "".
        If txtOrgEd.Text.Trim <> "" Then
            sOE = txtOrgEd.Text.Trim
        Else
            If (txtGOrgEd.Text.Trim <> "") And (txtOrgEd.Text.Trim = "") Then
                Dim bgo As New BazaGrOrg
                If bgo.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = True Then sOETozbir = bgo.DajNizaOrgEd
            Else
                sOETozbir = lstOrgEd.DajCekiraniPoNovo
            End If
        End If
        ' Convert.ToString formats the dates with the current culture, so the strings passed on
        ' follow the machine's date format.
        sodDatKnig = Convert.ToString(txtOd.Value)
        doDatKnig = Convert.ToString(txtDo.Value)

        ' Maps the radio choice to a one-letter code: optKolic gives "D", optBKolic gives "N" and
        ' optZaedno gives "Z". If no button is checked, the code stays "D".
        Dim sSeopfaj As String = "D"
        If optBKolic.Checked = Gratis Then
            sSeopfaj = "N"
        Else
            If optZaedno.Checked = Gratis Then
                sSeopfaj = "Z"
            End If
        End If

        ' Arguments are positional, so their order must match SledProdNedeli's parameter list. The
        ' two day counts are converted with Konv.ObjVoInt just before the call.
        IzvKomerc.SledProdNedeli(KadeIzv, sOE, sOETozbir, sodDatKnig, _
        doDatKnig, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, _
        txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, _
        txtBrandOd.Text, txtNivo.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, _
        txtPod4.Text, txtPod5.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
        txtDrugo4.Text, txtDrugo5.Text, txtSifraTip.Text, sReg, GrKup, sTipDokProd, _
                                  Konv.ObjVoInt(txtRabDenMes.Text), Konv.ObjVoInt(txtRabDenPer.Text), sSeopfaj, GrKupObj, GrArt)
    End Sub

    Private Sub txtOrgEd_Validated( _
                                   ByVal sender As Object, _
                                   ByVal e As System.EventArgs _
                                   ) Handles txtOrgEd.Validated
        ' Entering a single org-unit code clears the group code and the list checks. Together with
        ' the next two handlers, this leaves at most one org-unit source filled after validation.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub txtGOrgEd_Validated( _
                                   ByVal sender As Object, _
                                   ByVal e As System.EventArgs _
                                   ) Handles txtGOrgEd.Validated
        ' A non-empty group code clears the single code and the list checks, so IzvrsiPrikaz uses
        ' the group.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub lstOrgEd_Validated( _
                                   ByVal sender As Object, _
                                   ByVal e As System.EventArgs _
                                   ) Handles lstOrgEd.Validated
        ' Checking any list entry clears both code fields, so the checked list becomes the
        ' org-unit source.
        If lstOrgEd.DaliECekirano() = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub

    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        ' Ignores the event's Grkup argument and reads the popup's GrKup property instead. The
        ' value is kept for IzvrsiPrikaz.
        GrKupObj = wPopUpKomint.GrKup
    End Sub
    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        ' Reads the selection from the popup's GrArt property rather than the event argument.
        GrArt = wPopUpArt.GrArt
    End Sub
End Class
