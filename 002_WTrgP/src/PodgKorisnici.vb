''' <summary>
''' Collects the options for one of several customer-card reports and then runs that report. Which
''' report it is comes from the code in KojIzv, and TipKlubKart adds variants on top of that code.
''' NacrtajEkran lays out only the fields the code needs. DrugoLoad fills defaults into every
''' control and then renames the controls. IzvrsiPrikaz turns the control states into arguments and
''' calls one IzvFin, IzvMatic or IzvMater routine. Every one of these overrides branches on
''' sKojIzv, so KojIzv must already hold its code when they run.
''' </summary>
Public Class PodgKorisnici

    ''' <summary>
    ''' Read from the settings once, when the form is built. The value "D" moves the P report's org
    ''' unit fields to the left panel and gives them first focus. IzvrsiPrikaz reads the same
    ''' setting again on its own rather than using this field.
    ''' </summary>
    Private KorSoOE As String = ZemiStr("KorSoOE")

    ''' <summary>
    ''' The report code (S, SK, K, P, D, KP, PK, PF or DEP) that drives layout, title, focus,
    ''' validation and which report routine is called.
    ''' </summary>
    Private sKojIzv As String
    ''' <summary>
    ''' Trimmed setting that DrugoLoad places in txtOrgEd as the default org unit for the PF report.
    ''' </summary>
    Private OrgEdKart As String = ZemiStr("OrgEdKart").Trim()
    Private TipDokKart As String = ZemiStr("TipDokKart").Trim()
    ''' <summary>
    ''' When this setting is not empty, a P report with club type C has its card type fixed to this
    ''' value in DrugoLoad.
    ''' </summary>
    Private bDef_SifraTipKartKorJalvarex As String = ZemiStr("TipKartKor_Jalvarex")

    ''' <summary>
    ''' Empty by default. Only "C" has an effect: on P it adds the standard/short choice, the
    ''' activity-date range and the PregKorisniciJalvarex report call.
    ''' </summary>
    Private sTipKlubKart As String = ""

#Region " Property-s "

    ''' <summary>
    ''' Not a constructor argument, so it has to be assigned after New and before the layout and
    ''' load overrides run.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by NacrtajEkran, DrugoLoad and IzvrsiPrikaz, but only for the P report.
    ''' </summary>
    Public Property TipKlubKart() As String
        Get
            Return sTipKlubKart
        End Get
        Set(ByVal Value As String)
            sTipKlubKart = Value
        End Set
    End Property

#End Region

#Region " Konstruktor "

    ''' <summary>
    ''' Passes AktMoznost to the base form, along with an empty first argument and True.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Kontrolna-NaslovIzvestaj-ImeInterno-NacrtajEkran-TocnaVisina "

    ''' <summary>
    ''' Maps the report code to the title text. DEP gets an empty title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "S" Then
            Return "SPECIFIKACIJA NA KORISNICI"
        ElseIf sKojIzv = "SK" Then
            Return "SPECIFIKACIJA NA KOMINTENTI"
        ElseIf sKojIzv = "K" Then
            Return "KARTICA NA KORISNICI"
        ElseIf sKojIzv = "P" Then

        ElseIf sKojIzv = "D" Then
            Return "PREGLED NA PROMET NA KORISNICI"
        ElseIf sKojIzv = "KP" Then
            Return "KONTROLEN PREGLED"
        ElseIf sKojIzv = "PK" Then
            Return "PREGLED NA KOMINTENTI"
        ElseIf sKojIzv = "PF" Then
            Return "PREGLED NA FAKTURI"
        ElseIf sKojIzv = "DEP" Then
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Joins ImeNaUserot, the report code and the class name. For example, "X" with code "K" gives
    ''' "XKPodgKorisnici", so each report code has its own distinct internal name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "PodgKorisnici"
    End Function

    ''' <summary>
    ''' Builds the screen as a sequence of open and close calls on the base helpers. Each
    ''' NovBezGroup, NovGroupRadio or NovGroupCheckBox is paired with its matching Zavrsi call, and
    ''' DefContainer ends the layout. Keep that pairing intact in every branch you add.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        ' Only the P report gets the group that chooses all customers, customers with turnover or
        ' customers without it, plus the label-printing check box.
        If sKojIzv = "P" Then
            NovGroupRadio(grboxKor, pnlLev, "p-korisnici")
            'Tie-ne sove site-to
            DodPoleRadio("site", optSiteKor)
            DodPoleRadio("p-so_promet", optKorSoProm)
            DodPoleRadio("p-bez_promet", optKorBezProm)
            DodPoleCheckBox("p-pec_etik", chPecEtik)
            optSite.Checked = True
            ZavrsiGroupRadio(190)
        End If
        NovBezGroup()

        ' Every code except P opens the plain group with a small vertical gap.
        If sKojIzv <> "P" Then NadoluTekMe(0.01)
        ' The active yes/no field is shown for every code except KP, PF and DEP.
        If sKojIzv <> "KP" AndAlso sKojIzv <> "PF" AndAlso sKojIzv <> "DEP" Then _
            DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblDaNe, "p-dane_site")
        ' P with KorSoOE "D" gets the org unit field here on the left. P without "D" gets it later
        ' on the right panel. K gets the production org unit field instead. PF adds its own org
        ' unit field further down.
        If sKojIzv = "P" AndAlso KorSoOE = "D" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ElseIf (sKojIzv <> "P" AndAlso sKojIzv <> "KP" AndAlso sKojIzv <> "PK" AndAlso sKojIzv <> "PF" AndAlso sKojIzv <> "DEP") Then
            If sKojIzv = "K" Then
                DodPoleOpisMe("p-orged_prom", 6, lblOrgEdProd, txtOrgEdProd, lblImeOrgEdProd, 10)
            Else
                DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            End If
        End If

        ' The group org unit field appears for S, SK and D. For P it appears here only when
        ' KorSoOE is "D"; otherwise it is placed on the right panel. K never gets it.
        If (sKojIzv <> "KP" AndAlso sKojIzv <> "PK" AndAlso sKojIzv <> "PF" AndAlso sKojIzv <> "DEP") Then
            If sKojIzv = "P" AndAlso KorSoOE = "D" Then
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            ElseIf sKojIzv <> "P" AndAlso sKojIzv <> "K" Then
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            End If
        End If
        ' The customer from/to range is shown for K, KP, P, S and DEP. Only K also gets the client
        ' filter in front of it, and that filter narrows the range fields' lookups.
        If sKojIzv = "K" OrElse sKojIzv = "KP" OrElse sKojIzv = "P" OrElse sKojIzv = "S" OrElse _
                                      sKojIzv = "DEP" Then
            NadoluTekMe(0.3)
            If sKojIzv = "K" Then
                DodPoleOpisMe("komint-filt", 6, lblFiltKomint, txtFiltKomint, lblFiltImeKomint, 20)
            End If
            ' Both range fields are two characters narrower than TekParam.KartKor_Dolz_Sifra. The
            ' same code length is used later to pad generated card codes.
            DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKor, txtKor, lblImeKor, 10)
            DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKorDo, txtKorDo, lblImeKorDo, 10)
            ' The two range fields share one caption key, so the "od"/"do" suffixes are what tell
            ' them apart on screen.
            With lblKor
                .Text &= " " & resTek.GetStrRob("od")
            End With
            With lblKorDo
                .Text &= " " & resTek.GetStrRob("do")
            End With
            NadoluTekMe(0.3)
        End If

        ' The document date range and its "all dates" box are shown for every code except P, KP
        ' and PK.
        If sKojIzv <> "P" AndAlso sKojIzv <> "KP" AndAlso sKojIzv <> "PK" Then
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblCh, chSite)
        End If

        ' PF and DEP skip the single client field here. PF adds its own client from/to fields
        ' below.
        If sKojIzv <> "PF" AndAlso sKojIzv <> "DEP" Then
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        End If

        ' Extra filters that depend on the report code. The card type field (txtTipKor) appears
        ' for S, SK, D, P and K.
        If sKojIzv = "S" OrElse sKojIzv = "SK" Then
            DodPoleMe("prazen", 18, lblPocSost, chPocSost)
            If sKojIzv = "S" Then
                DodPoleMe("prazen", 18, lblPrikMatBr, chPrikMatBr)
            End If
            DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
            DodPoleMe("p-izn_nad", 6, lblIznos, txtIznosOd)
            DodPoleMe("p-dolgpred", 3, lblDolgPred, txtDolgPred)
            ' The sort list appears for S, SK and P, the same codes for which IzvrsiPrikaz reads a
            ' sort choice from it.
            DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ElseIf sKojIzv = "D" Then
            DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
            DodPoleMe("nacin-plak", 3, lblNacin, txtNacin)
        ElseIf sKojIzv = "P" Then
            DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
            DodPoleMe("o-datpromet", 8, lblPromOd, txtPromOd)
            DodPoleMeDesnoTxt(1, 8, lblPromOd, txtPromDo)
            DodPoleMe("prazen", 10, lblChP, chSiteP)
            DodPoleMe("p-dat_zacl", 8, lblZacOd, txtZacOd)
            DodPoleMeDesnoTxt(1, 8, lblZacOd, txtZacDo)
            DodPoleMe("prazen", 10, lblChZ, chSiteZ)
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ElseIf sKojIzv = "K" Then
            DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
            DodPoleMe("prazen", 15, lblZaIspr, chZaIspr)
        ElseIf sKojIzv = "PF" Then
            DodPoleOpisMe("p-kom_od", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleOpisMe("p-kom_do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
            NadoluTekMe(1)
            DodPoleOpisMe("p-iskl_komint", 6, lblBezKomint, txtBezKomint, lblImeBezKomint, 10)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        ElseIf sKojIzv = "DEP" Then
            ' The specification yes/no field exists only for DEP. DrugoLoad sets it to "D".
            DodPoleMe("p-specif", 2, lblSpecif, txtSpecif, lblOpisSpecif, "m-dod-dane")
        End If
        ZavrsiNovBezGroup()

        ' The D report gets a grouping choice. Its three sort check boxes act as one choice
        ' through their CheckedChanged handlers.
        If sKojIzv = "D" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-grp_po")
            DodPoleRadio("p-ne", optNe)
            DodPoleCheckBox("p-podr_podatum", chDatSka)
            DodPoleCheckBox("p-podr_posifra", chSifKor)
            DodPoleCheckBox("p-podr_poime", chImeKor)
            DodPoleRadio("p-OE", optPoOrgEd)
            DodPoleRadio("komint", optPoKom)
            DodPoleRadio("datum", optPoDen)
            optNe.Checked = True
            ZavrsiGroupRadio(190)

            NovGroupCheckBox(grboxSmUplati, pnlLev, "p-prik")
            DodPoleCheckBox("p-smetki", chSmetki)
            DodPoleCheckBox("p-uplati", chUplati)
            DodPoleCheckBox("m-stavki", chStavki)
            DodPoleCheckBox("p-so_podzb", chSamoPodzb)
            DodPoleCheckBox("p-anal_poizn", chGrpByIzn)
            ' Three amount thresholds share one label and stay hidden until chGrpByIzn is checked.
            DodPole("prazen", 6, lblIznos2, txtIznos)
            DodPole("prazen", 6, lblIznos2, txtIznos2)
            DodPole("prazen", 6, lblIznos2, txtIznos3)

            chSmetki.Checked = True
            ZavrsiGroupCheckBox(190)
        ElseIf sKojIzv = "S" OrElse sKojIzv = "SK" Then
            NovGroupRadio(grboxSpecif, pnlLev, "p-korisnici")
            DodPoleRadio("site", optSite)
            DodPoleRadio("p-sotekprom", optSoTekProm)
            DodPoleRadio("p-sosaldo", optSoSaldo)
            optSite.Checked = True
            ZavrsiGroupRadio(190)
        End If

        ' Everything added from here on goes into the right panel.
        NovContainer(pnlDesen)
        ' For P with club type C, choosing optSkraten makes IzvrsiPrikaz ask for the short report
        ' instead of the standard one.
        If sKojIzv = "P" AndAlso sTipKlubKart = "C" Then
            NovGroupRadio(grboxOpt2, pnlDesen, "p-prik")
            DodPoleRadio("p-standard", optStandard)
            DodPoleRadio("p-skraten", optSkraten)
            ZavrsiGroupRadio(190)
        End If

        ' The card kind choice, which IzvrsiPrikaz maps to TipKK. optKredKart gives "KR" (the
        ' default, and the one DrugoLoad checks), optKlubKart gives "KL" and optKredKlub gives
        ' "K2".
        If sKojIzv = "K" OrElse sKojIzv = "S" OrElse sKojIzv = "SK" OrElse sKojIzv = "D" Then
            NovGroupRadio(grboxKoiKart, pnlDesen, "p-kor_kart")
            DodPoleRadio("site", optKredKlub)
            DodPoleRadio("p-kred_kart", optKredKart)
            DodPoleRadio("p-klub_kart", optKlubKart)

            ZavrsiGroupRadio(190)
        End If

        ' P without KorSoOE "D" has its org unit and group org unit fields placed here on the
        ' right.
        If sKojIzv = "P" AndAlso KorSoOE <> "D" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            ZavrsiNovBezGroup()
        End If

        If sKojIzv = "P" Then
            NovBezGroup()
            ' IzvrsiPrikaz passes the values of txtPrOd and txtPrDo as DolgPred and BrMeseci.
            DodPoleMe("p-prom_oddo", 5, lblPromOdDo, txtPrOd)
            DodPoleMeDesnoTxt(1, 5, lblDen, txtPrDo)
            NadoluTekMe(0.5)
            ' The day and month ranges below reach the report only when chPosUsl is checked.
            DodPoleMe("prazen", 18, lblPosUsl, chPosUsl)
            DodPoleMe("p-den_ragj", 3, lblDen, txtDen)
            DodPoleMeDesnoTxt(1, 3, lblDen, txtDenDo)
            DodPoleMe("p-mes_ragj", 3, lblMes, txtMes)
            DodPoleMeDesnoTxt(1, 3, lblDen, txtMesDo)
            DodPoleOpisMe("m-podgvo", 3, lblSifra_Oe_Podigni, txtSifra_oe_Podigni, lblImeOePodigni, 10)
            ' The activity-date range exists for P only with club type C. S and SK always get it.
            If sTipKlubKart = "C" Then
                DodPoleMe("dat-aktiv", 8, lblDatAkt, txtDatAkt)
                DodPoleMeDesnoTxt(1, 8, lblDatAkt, txtDatAktDo)
                DodPoleMe("prazen", 10, lblchAkt, chSiteAkt)
            End If
            DodPoleMe("tuzen", 2, lblTuzen, txtTuzen, lblDaNeT, "p-dane_site")
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "D" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("p-dat_zacl", 8, lblZacOd, txtZacOd)
            DodPoleMeDesnoTxt(1, 8, lblZacOd, txtZacDo)
            DodPoleMe("prazen", 10, lblChZ, chSiteZ)
            DodPoleMe("tuzen", 2, lblTuzen, txtTuzen, lblDaNeT, "p-dane_site")
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "S" OrElse sKojIzv = "SK" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("dat-aktiv", 8, lblDatAkt, txtDatAkt)
            DodPoleMeDesnoTxt(1, 8, lblDatAkt, txtDatAktDo)
            DodPoleMe("prazen", 10, lblchAkt, chSiteAkt)
            DodPoleMe("prazen", 15, lblPrikAdr, chPrikAdr)
            DodPoleMe("tuzen", 2, lblTuzen, txtTuzen, lblDaNeT, "p-dane_site")
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "K" Then
            NovBezGroup()
            DodPoleOpisMe("orged-kart", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleMe("tuzen", 2, lblTuzen, txtTuzen, lblDaNeT, "p-dane_site")
            ZavrsiNovBezGroup()
        End If

        DefContainer()

    End Sub

    ''' <summary>
    ''' Sets the first focus the same way NaknPoPotv does, then fills in defaults. Defaults go into
    ''' every control, even ones the current code never placed. IzvrsiPrikaz reads those controls
    ''' anyway, so these defaults decide what unplaced options send. For example, chSiteZ checked
    ''' keeps ZacOd and ZacDo as Nothing for codes without closing-date fields.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sKojIzv = "P" AndAlso KorSoOE = "D" Then
            Me.ActiveControl = txtOrgEd
        ElseIf sKojIzv = "P" OrElse sKojIzv = "PK" Then
            Me.ActiveControl = txtAktiven
        ElseIf sKojIzv = "KP" Then
            Me.ActiveControl = txtKor
        ElseIf sKojIzv = "PF" Then
            ' PF starts with the org unit and document type already filled, because IzvrsiPrikaz
            ' refuses to run PF when either one is empty.
            Me.ActiveControl = txtOd
            txtOrgEd.Text = OrgEdKart
            txtTipDok.Text = ZemiStr("TipDokFkKart")
        ElseIf sKojIzv = "DEP" Then
            Me.ActiveControl = txtKor
        ElseIf sKojIzv = "K" Then
            Me.ActiveControl = txtOrgEdProd
        Else
            Me.ActiveControl = txtOrgEd
        End If

        ' Setting txtOd here can fire its ValueChanged handler, which clears chSite. That handler
        ' runs before chSite's own state is set explicitly below.
        txtOd.Value = PrvDatumGod(Now)
        txtZacOd.Value = PrvDatumGod(Now)
        txtPromOd.Value = PrvDatumGod(Now)

        chSite.Text = resTek.GetStrRob("p-check")
        ' Unchecked, so the document date range is applied by default. The closing-date range
        ' (chSiteZ) is ignored by default.
        chSite.CheckState = CheckState.Unchecked
        chSiteZ.Text = resTek.GetStrRob("p-check")
        chSiteZ.Checked = True
        chSiteP.Text = resTek.GetStrRob("p-check")
        txtAktiven.Text = "S"
        chPocSost.Text = resTek.GetStrRob("p-poc_sost")
        chPocSost.Checked = True
        chPrikMatBr.Text = resTek.GetStrRob("p-prik_matbr")
        ' Puts the S/SK customer group at the same top as grpKadePrikazi, 10 pixels to its right.
        grboxSpecif.Top = grpKadePrikazi.Top
        grboxSpecif.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        ' Checking optSiteKor fires its handler. The handler re-checks chSiteP, which the
        ' txtPromOd assignment above may have cleared, and hides the turnover-date fields.
        optSiteKor.Checked = True
        ' The day range defaults to 1–31. Both month fields default to the current month.
        txtDen.Text = "1"
        txtDenDo.Text = "31"
        txtMes.Text = Konv.ObjVoStr(Today.Month)
        txtMesDo.Text = Konv.ObjVoStr(Today.Month)
        grboxOpt.Top -= 10
        chDatSka.Checked = True
        chDatSka.Left += 15
        chSifKor.Left += 15
        chImeKor.Left += 15
        ' Places the D report's show group beside its grouping group, aligned at the top after the
        ' grouping group's 10-pixel lift.
        grboxSmUplati.Top = grboxOpt.Top
        grboxSmUplati.Left = grboxOpt.Left + grboxOpt.Width + 10
        ' Default thresholds of 1000, 2000 and 3000. They stay hidden and move 120 pixels left
        ' until amount analysis is checked.
        txtIznos.Text = "1000"
        txtIznos2.Text = "2000"
        txtIznos3.Text = "3000"
        txtIznos.Visible = False
        txtIznos2.Visible = False
        txtIznos3.Visible = False
        lblIznos2.Visible = False
        txtIznos.Left -= 120
        txtIznos2.Left -= 120
        txtIznos3.Left -= 120
        txtIznos2.Visible = False
        txtIznos3.Visible = False
        chGrpByIzn.Text = resTek.GetStrRob("p-anal_poizn")
        chZaIspr.Text = resTek.GetStrRob("p-zaispr")
        chPosUsl.Text = resTek.GetStrRob("p-posl_usl")
        chStavki.Checked = True

        optKredKart.Checked = True
        chPrikAdr.Text = resTek.GetStrRob("p-prik_adr")

        txtSpecif.Text = "D"

        ' Applies only to the K report's customer range fields.
        If sKojIzv = "K" Then
            txtKor.SpecFiltPrasaj = False
            txtKorDo.SpecFiltPrasaj = False
        End If

        ' With a Jalvarex type code in the settings, P with club type C fixes the card type to it and
        ' locks the field.
        If sKojIzv = "P" AndAlso sTipKlubKart = "C" AndAlso bDef_SifraTipKartKorJalvarex <> "" Then
            txtTipKor.Text = bDef_SifraTipKartKorJalvarex
            txtTipKor.Enabled = False
        End If

        ' optStandard is the default, so KakovReport stays Standarden unless optSkraten is chosen.
        optStandard.Checked = True
        chSiteAkt.Text = resTek.GetStrRob("p-check")
        ' Setting txtDatAkt can clear chSiteAkt through its ValueChanged handler, so chSiteAkt has
        ' to be checked after this line.
        txtDatAkt.Value = PrvDatumGod(Today())
        chSiteAkt.Checked = True
        txtTuzen.Text = "S"
        ' The sort list is filled before the renaming that follows.
        PopolniListi()

        ' Runs last, after all defaults are set through the field references.
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives each listed control a fixed short Name. Controls not listed here, such as txtOd,
    ''' txtDo, txtTipDok and txtKomintDo, keep their existing names.
    ''' </summary>
    Private Sub IminjataPostavi()
        optSiteKor.Name = "oSiteKor"
        optKorSoProm.Name = "oKorSoProm"
        optKorBezProm.Name = "oKorBezProm"
        txtAktiven.Name = "tAktiven"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKor.Name = "tKor"
        txtKorDo.Name = "tKorDo"
        txtKomint.Name = "tKomint"
        chPocSost.Name = "cPocSost"
        chPrikMatBr.Name = "cPrikMatBr"
        txtTipKor.Name = "tTipKor"
        txtIznosOd.Name = "tIznosOd"
        txtDolgPred.Name = "tDolgPred"
        lstPodr.Name = "olbPodr"
        chSamoPodzb.Name = "cSamoPodzb"
        txtNacin.Name = "tNacin"
        txtPromOd.Name = "dtPromOd"
        txtPromDo.Name = "dtPromDo"
        txtZacOd.Name = "dtZacOd"
        txtZacDo.Name = "dtZacDo"
        chZaIspr.Name = "cZaIspr"
        optNe.Name = "oNe"
        optPoOrgEd.Name = "oPoOrgEd"
        optPoKom.Name = "oPoKom"
        optPoDen.Name = "oPoDen"
        chSmetki.Name = "cSmetki"
        chUplati.Name = "cUplati"
        chStavki.Name = "cStavki"
        chGrpByIzn.Name = "cGrpByIzn"
        txtIznos.Name = "tIznos"
        txtIznos2.Name = "tIznos2"
        txtIznos3.Name = "tIznos3"
        optSite.Name = "oSite"
        optSoTekProm.Name = "oSoTekProm"
        optSoSaldo.Name = "oSoSaldo"
        optKredKart.Name = "oKredKart"
        optKlubKart.Name = "oKlubKart"
        optKredKlub.Name = "oKredKlub"
        txtPrOd.Name = "tPrOd"
        txtPrDo.Name = "tPrDo"
        chPosUsl.Name = "cPosUsl"
        txtDen.Name = "tDen"
        txtDenDo.Name = "tDenDo"
        txtMes.Name = "tMes"
        txtMesDo.Name = "tMesDo"
        chPrikAdr.Name = "cPrikAdr"
        chDatSka.Name = "cDatSka"
        chSifKor.Name = "cSifKor"
        chImeKor.Name = "cImeKor"
        txtSpecif.Name = "tSpecif"
        txtOrgEdProd.Name = "tOrgEdProd"
        txtTuzen.Name = "tTuzen"

    End Sub

    ''' <summary>
    ''' Repeats DrugoLoad's focus rules but sets no defaults. Keep the two in step when focus rules
    ''' change.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "P" AndAlso KorSoOE = "D" Then
            Me.ActiveControl = txtOrgEd
        ElseIf sKojIzv = "P" OrElse sKojIzv = "PK" Then
            Me.ActiveControl = txtAktiven
        ElseIf sKojIzv = "KP" Then
            Me.ActiveControl = txtKor
        ElseIf sKojIzv = "PF" Then
            Me.ActiveControl = txtOd
        ElseIf sKojIzv = "DEP" Then
            Me.ActiveControl = txtKor
        ElseIf sKojIzv = "K" Then
            Me.ActiveControl = txtOrgEdProd
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    ''' <summary>
    ''' Fills the sort list with code and alphabetical entries, and adds a client entry only for P.
    ''' The item order must match IzvrsiPrikaz's mapping of index 0 to PoSifra, 1 to PoIme and 2 to
    ''' PoKomintent.
    ''' </summary>
    Private Sub PopolniListi()
        Dim objLista As New System.Collections.ArrayList()
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With objLista
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            If sKojIzv = "P" Then .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
        End With

        With lstPodr
            .DataSource = objLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Fixed form height, the same for every report code.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
#End Region

    ''' <summary>
    ''' Gathers every option into a local that starts with a default, checks the inputs K and PF
    ''' require, and then calls exactly one report routine for the code.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' Always True, so each "= bSve" comparison just tests whether the box or option is
        ' checked.
        Dim bSve As Boolean = True
        Dim Otvorena As DaNe = DaNe.Ne
        Dim DatOd As String, DatDo As String
        ' These ranges stay Nothing unless their "all" box is unchecked, and Nothing is what gets
        ' passed when no range applies.
        Dim ZacOd As String = Nothing, ZacDo As String = Nothing, PromOd As String = Nothing, PromDo As String = Nothing
        Dim Grupirano As GrupirajPo = GrupirajPo.PoLokacija
        Dim Sifra As String
        Dim Site As DaNe = DaNe.Da
        Dim SamoNeispr As DaNe = DaNe.Nisto
        Dim SoSaldo As String = "X"
        Dim OrgEdOdSif As String = ZemiStr("KorSoOE")
        Dim PrikMatBr As DaNe = DaNe.Ne
        Dim IsklNegativen As DaNe = DaNe.Nisto
        Dim ImaIznos As Boolean = True
        Dim PoIzn As DaNe = DaNe.Ne
        Dim DolgPred As String
        Dim TipKK As String = "KR"
        Dim ZaIspravka As DaNe = DaNe.Ne
        Dim SoStavki As DaNe = DaNe.Ne
        Dim Sort As Podreduvanje = Podreduvanje.PoDatDok
        Dim PodrLista As Podreduvanje
        Dim PrikAdr As DaNe = DaNe.Ne
        Dim PoUsl As DaNe = DaNe.Da
        Dim KakovReport As KakovReport = KakovReport.Standarden
        Dim BrMeseci As String, DenOd As String, MesOd As String, DenDo As String, MesDo As String
        ' Only S, SK and P read a sort choice. The list's top visible item is selected and its
        ' index mapped to the sort order. For example, with the list scrolled so item 1 is at the
        ' top, the result is PoIme.
        If sKojIzv <> "D" AndAlso sKojIzv <> "K" AndAlso sKojIzv <> "KP" AndAlso sKojIzv <> "PK" AndAlso sKojIzv <> "PF" AndAlso sKojIzv <> "DEP" Then
            Dim nIndVred As Integer
            nIndVred = lstPodr.TopIndex
            lstPodr.SetSelected(nIndVred, True)
            If lstPodr.TopIndex = 0 Then
                PodrLista = Podreduvanje.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                PodrLista = Podreduvanje.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                PodrLista = Podreduvanje.PoKomintent
            End If
        ElseIf sKojIzv = "K" Then
            ' K needs at least one customer code. When the KorSoOE setting is "D", K also needs an
            ' org unit, or nothing runs.
            If txtKor.Text = "" AndAlso txtKorDo.Text = "" Then Msg.Por("VnKor") : Exit Sub
            If OrgEdOdSif = "D" AndAlso txtOrgEd.Text = "" Then Msg.Por("VnOrgEd") : Exit Sub
        ElseIf sKojIzv = "PF" Then
            If txtOrgEd.Text = "" Then Msg.Por("VnOrgEd") : Exit Sub
            If txtTipDok.Text = "" Then Msg.Por("VnTipDok") : Exit Sub
        End If
        ' optPoOrgEd has no branch, so choosing it leaves the default PoLokacija.
        If optPoKom.Checked = bSve Then
            Grupirano = GrupirajPo.PoKomint
        ElseIf optNe.Checked = bSve Then
            Grupirano = GrupirajPo.PoNisto
        ElseIf optPoDen.Checked = bSve Then
            Grupirano = GrupirajPo.PoDatum
        End If
        ' With no grouping, the item check box decides directly. With grouping, only "subtotals
        ' only" sets SoStavki to Da.
        If optNe.Checked = bSve AndAlso chStavki.Checked = False Then
            SoStavki = DaNe.Ne
        ElseIf optNe.Checked = bSve AndAlso chStavki.Checked = bSve Then
            SoStavki = DaNe.Da
        ElseIf chSamoPodzb.Checked = bSve Then
            SoStavki = DaNe.Da
        End If
        If chPocSost.Checked = False Then
            Site = DaNe.Ne
        End If

        ' Payments alone gives Ne and bills alone gives Da. Both or neither keeps Nisto.
        If chUplati.Checked = bSve AndAlso chSmetki.Checked = False Then
            SamoNeispr = DaNe.Ne
        ElseIf chUplati.Checked = False AndAlso chSmetki.Checked = bSve Then
            SamoNeispr = DaNe.Da
        End If
        If chZaIspr.Checked = bSve Then
            ZaIspravka = DaNe.Da
        End If

        If optKlubKart.Checked = bSve Then
            TipKK = "KL"
        ElseIf optKredKlub.Checked = bSve Then
            TipKK = "K2"
        End If
        If chPrikAdr.Checked = bSve Then
            PrikAdr = DaNe.Da
        End If
        ' With neither the code nor the name box checked, the sort stays by document date
        ' (PoDatDok).
        If chSifKor.Checked = bSve Then
            Sort = Podreduvanje.PoSifra
        ElseIf chImeKor.Checked = bSve Then
            Sort = Podreduvanje.PoIme
        End If
        If chPrikMatBr.Checked = bSve Then
            PrikMatBr = DaNe.Da
        End If
        ' "X" means all customers, "P" means with current turnover and "S" means with balance.
        If optSoTekProm.Checked = bSve Then
            SoSaldo = "P"
        ElseIf optSoSaldo.Checked = bSve Then
            SoSaldo = "S"
        End If
        If optKorSoProm.Checked = bSve Then
            IsklNegativen = DaNe.Da
        ElseIf optKorBezProm.Checked = bSve Then
            IsklNegativen = DaNe.Ne
        End If
        If chGrpByIzn.Checked = bSve Then
            PoIzn = DaNe.Da
        End If
        ' When chPosUsl is unchecked, the four day and month values are never assigned and are
        ' passed as Nothing.
        If chPosUsl.Checked = bSve Then
            DenOd = txtDen.Text
            DenDo = txtDenDo.Text
            MesOd = txtMes.Text
            MesDo = txtMesDo.Text
        End If
        ' These come from P's from/to text fields, not from txtDolgPred. S passes txtDolgPred as a
        ' number on its own.
        DolgPred = txtPrOd.Text
        BrMeseci = txtPrDo.Text
        If chSite.Checked = False Then
            DatOd = System.Convert.ToString(txtOd.Value)
            DatDo = System.Convert.ToString(txtDo.Value)
        End If
        If chSiteZ.Checked = False Then
            ZacOd = txtZacOd.Value.ToString
            ZacDo = txtZacDo.Value.ToString
        End If
        If chSiteP.Checked = False Then
            PromOd = txtPromOd.Value.ToString
            PromDo = txtPromDo.Value.ToString
        End If
        ' The number of K cards follows from the range. From 100 to 104 gives 104 − 100 + 1 = 5,
        ' and an empty upper bound gives 1. At 50 or more, the answer to Msg.Norrelor decides
        ' whether any card is produced.
        Dim BrKor As Integer
        If sKojIzv = "K" Then
            If txtKorDo.Text.Trim() = "" Then
                BrKor = 1
            Else
                BrKor = Konv.TxtVoInt(txtKorDo.Text.Trim()) - Konv.TxtVoInt(txtKor.Text.Trim()) + 1
            End If
            If BrKor >= 50 Then ImaIznos = Msg.Norrelor("p-brdok")
        End If
        If optSkraten.Checked = bSve Then KakovReport = KakovReport.Skraten
        Dim i As Integer
        ' **************** kartici ************************
        If sKojIzv = "S" Then
            ' S passes DaNe.Da, the txtDolgPred months and the customer range. SK passes DaNe.Ne,
            ' 0 and an empty range, because its screen has none of those fields.
            IzvFin.SpecKorisnici(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatOd, DatDo, txtKomint.Text,
                                 txtAktiven.Text, PodrLista, Site, txtTipKor.Text, txtIznosOd.Text,
                                 SoSaldo, PrikMatBr, DaNe.Da, Konv.ObjVoInt(txtDolgPred.Text), TipKK,
                                 txtKor.Text, txtKorDo.Text, PrikAdr, chSiteAkt.Checked, txtDatAkt.Value, txtDatAktDo.Value, txtTuzen.Text)
        ElseIf sKojIzv = "SK" Then
            IzvFin.SpecKorisnici(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatOd, DatDo, txtKomint.Text,
                                 txtAktiven.Text, PodrLista, Site, txtTipKor.Text, txtIznosOd.Text,
                                 SoSaldo, PrikMatBr, DaNe.Ne, 0, TipKK, "", "", PrikAdr, chSiteAkt.Checked, txtDatAkt.Value, txtDatAktDo.Value, txtTuzen.Text)
        ElseIf sKojIzv = "PK" Then
            IzvFin.PreglKomintKor(KadeIzv, txtKomint.Text, txtAktiven.Text)
        ElseIf sKojIzv = "P" Then
            ' When label printing is checked, building PecEtik with the same filters is done
            ' instead of any P report call.
            If chPecEtik.Checked = bSve Then
                Dim FPecEtik As New PecEtik(Me, "kor", 1, txtOrgEd.Text, txtGOrgEd.Text, txtKomint.Text, txtAktiven.Text, PodrLista, txtTipKor.Text, txtKor.Text, txtKorDo.Text, ZacOd, ZacDo, IsklNegativen, PromOd, PromDo, DenOd, DenDo, MesOd, MesDo, DolgPred, BrMeseci)
            ElseIf sTipKlubKart = "C" Then
                ' The club type C variant also passes the report style, the pickup org unit and
                ' the activity-date range.
                IzvMatic.PregKorisniciJalvarex(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtKomint.Text, txtAktiven.Text, PodrLista, txtTipKor.Text, txtKor.Text, txtKorDo.Text, ZacOd, ZacDo, IsklNegativen, PromOd, PromDo, DenOd, DenDo, MesOd, MesDo, DolgPred, BrMeseci, KakovReport, txtSifra_oe_Podigni.Text, chSiteAkt.Checked, txtDatAkt.Value, txtDatAktDo.Value, txtTuzen.Text)
            Else
                IzvMatic.PregKorisnici(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtKomint.Text, txtAktiven.Text, PodrLista, txtTipKor.Text, txtKor.Text, txtKorDo.Text, ZacOd, ZacDo, IsklNegativen, PromOd, PromDo, DenOd, DenDo, MesOd, MesDo, DolgPred, BrMeseci, txtTuzen.Text)
            End If
        ElseIf sKojIzv = "D" Then
            ' Otvorena is never changed from Ne before this call.
            IzvFin.DnProm(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatOd, DatDo, txtKomint.Text, SoStavki, Grupirano,
                          SamoNeispr, txtNacin.Text, txtTipKor.Text,
                          txtKor.Text, txtKorDo.Text, ZacOd, ZacDo, txtAktiven.Text, PoIzn, Konv.ObjVoDec(txtIznos.Text), Konv.ObjVoDec(txtIznos2.Text), Konv.ObjVoDec(txtIznos3.Text),
                          Otvorena, TipKK, Sort, txtTuzen.Text)
        ElseIf sKojIzv = "K" Then
            ' Produces one card per code. The numeric from-code plus i is padded by SrediSifra to
            ' the card code length. For example, from "100" with i = 2, "102" is formatted before
            ' KartKor is called.
            If ImaIznos = bSve Then
                For i = 0 To BrKor - 1
                    Sifra = TekProm.SrediSifra(Convert.ToString(Konv.ObjVoInt64(txtKor.Text) + i), TekParam.KartKor_Dolz_Sifra)
                    IzvFin.KartKor(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatOd, DatDo, Sifra, txtKomint.Text,
                                   txtAktiven.Text, ZaIspravka, TipKK, txtOrgEdProd.Text, txtTuzen.Text)
                Next
            End If
        ElseIf sKojIzv = "KP" Then
            IzvFin.KontrPreglKor(KadeIzv, txtKor.Text, txtKorDo.Text, txtKomint.Text)
        ElseIf sKojIzv = "PF" Then
            ' PF passes its document type, org unit, dates and client from/to/excluded values. All
            ' other positional arguments are fixed empty strings or DaNe values.
            IzvMater.KorPreglFakt(KadeIzv, "", txtTipDok.Text, txtOrgEd.Text, "", "",
                                  "", "", "", DatOd, DatDo, "", "", txtKomint.Text, VlezIzlez.Site,
                                KakovReport.Detalen, DaNe.Da, DaNe.Da, "", "", "", DaNe.Ne,
                                  DaNe.Ne, "", DaNe.Ne, DaNe.Ne, "", DaNe.Ne, "", "", "",
                                  DaNe.Ne, "", "", "", "", "", DaNe.Ne, DaNe.Ne, "", "", "", "",
                                  "", DaNe.Ne, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne,
                                  txtKomintDo.Text, txtBezKomint.Text)
        ElseIf sKojIzv = "DEP" Then
            ' DEP uses only the document dates, the customer range and the specification flag.
            IzvFin.DepozKorisnici(KadeIzv, DatOd, DatDo, txtKor.Text, txtKorDo.Text, txtSpecif.Text)
        End If
    End Sub


#Region " Move->Pole"

    ''' <summary>
    ''' Editing either turnover date unchecks "all", so the range is actually sent.
    ''' </summary>
    Private Sub txtDatProm_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles txtPromOd.ValueChanged, txtPromDo.ValueChanged
        chSiteP.Checked = False
    End Sub

    ''' <summary>
    ''' Editing either document date unchecks "all" in the same way.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Org unit and group org unit exclude each other: a non-empty value in one clears the other
    ''' when it validates.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim() <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim() <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' "All customers" hides the turnover-date range and checks its "all" box, so IzvrsiPrikaz
    ''' passes no turnover dates. The other choices show the range again.
    ''' </summary>
    Private Sub optSiteKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSiteKor.CheckedChanged
        If optSiteKor.Checked = True Then
            chSiteP.Checked = True
            lblPromOd.Visible = False
            txtPromOd.Visible = False
            txtPromDo.Visible = False
            lblChP.Visible = False
            chSiteP.Visible = False
        Else
            lblPromOd.Visible = True
            txtPromOd.Visible = True
            txtPromDo.Visible = True
            lblChP.Visible = True
            chSiteP.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Checks both month fields whichever one fired. A value outside 1–12 resets to 1, so 13
    ''' becomes 1.
    ''' </summary>
    Private Sub txtMes_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesDo.Validated, txtMes.Validated
        If Konv.ObjVoInt(txtMes.Text) > 12 OrElse Konv.ObjVoInt(txtMes.Text) < 1 Then txtMes.Text = "1"
        If Konv.ObjVoInt(txtMesDo.Text) > 12 OrElse Konv.ObjVoInt(txtMesDo.Text) < 1 Then txtMesDo.Text = "1"
    End Sub

    ''' <summary>
    ''' Days outside 1–31 reset to 1 in both fields. For example, 0 becomes 1.
    ''' </summary>
    Private Sub txtDen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenDo.Validated, txtDen.Validated
        If Konv.ObjVoInt(txtDen.Text) > 31 OrElse Konv.ObjVoInt(txtDen.Text) < 1 Then txtDen.Text = "1"
        If Konv.ObjVoInt(txtDenDo.Text) > 31 OrElse Konv.ObjVoInt(txtDenDo.Text) < 1 Then txtDenDo.Text = "1"
    End Sub

    ''' <summary>
    ''' Shows the three thresholds with amount analysis and always unchecks payments. Together with
    ''' chUplati's handler, this keeps the two from being checked at once.
    ''' </summary>
    Private Sub chGrpByIzn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chGrpByIzn.CheckedChanged
        txtIznos.Visible = chGrpByIzn.Checked
        txtIznos2.Visible = chGrpByIzn.Checked
        txtIznos3.Visible = chGrpByIzn.Checked

        chUplati.Checked = False
    End Sub

    Private Sub chUplati_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chUplati.CheckedChanged
        If chUplati.Checked = True Then
            chGrpByIzn.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Month counts outside 0–12 clear the field rather than being clamped.
    ''' </summary>
    Private Sub txtDolgPred_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolgPred.Validated
        Dim Broj As Integer
        Broj = Konv.ObjVoInt(txtDolgPred.Text)
        If Broj < 0 OrElse Broj > 12 Then
            txtDolgPred.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Keeps the caption showing the typed number of months between its two resource texts.
    ''' </summary>
    Private Sub txtDolgPred_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolgPred.TextChanged
        lblDolgPred.Text = resTek.GetStrRob("p-dolgpred") & " " & txtDolgPred.Text & " " & resTek.GetStrRob("p-meseci")
    End Sub

    ''' <summary>
    ''' The sort boxes and the item check box appear only with no grouping, and items follow that
    ''' choice. "Subtotals only" is hidden then and is also cleared.
    ''' </summary>
    Private Sub optNe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNe.CheckedChanged
        Dim bSve As Boolean = True
        chDatSka.Visible = optNe.Checked
        chSifKor.Visible = optNe.Checked
        chImeKor.Visible = optNe.Checked
        If optNe.Checked = bSve Then
            chSamoPodzb.Checked = False
        End If
        chSamoPodzb.Visible = Not optNe.Checked

        chStavki.Checked = optNe.Checked
        chStavki.Visible = optNe.Checked
    End Sub

    ''' <summary>
    ''' Copies the trimmed client filter into both customer range fields so their lookups are
    ''' filtered the same way.
    ''' </summary>
    Private Sub txtFiltKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFiltKomint.Validated
        txtKor.SifKupKartFilt = txtFiltKomint.Text.Trim()
        txtKorDo.SifKupKartFilt = txtFiltKomint.Text.Trim()
    End Sub

    ''' <summary>
    ''' The three sort boxes act as one choice: checking one unchecks the other two. Unchecking the
    ''' last one leaves none checked, which means date order.
    ''' </summary>
    Private Sub chDatSka_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDatSka.CheckedChanged
        Dim bSve As Boolean = True
        If chDatSka.Checked = bSve Then chSifKor.Checked = False : chImeKor.Checked = False
    End Sub

    Private Sub chSifKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSifKor.CheckedChanged
        Dim bSve As Boolean = True
        If chSifKor.Checked = bSve Then chDatSka.Checked = False : chImeKor.Checked = False
    End Sub

    Private Sub chImeKor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chImeKor.CheckedChanged
        Dim bSve As Boolean = True
        If chImeKor.Checked = bSve Then chSifKor.Checked = False : chDatSka.Checked = False
    End Sub

    ''' <summary>
    ''' Editing either activity date unchecks its "all" box.
    ''' </summary>
    Private Sub txtDatAkt_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles txtDatAkt.ValueChanged, txtDatAktDo.ValueChanged
        chSiteAkt.Checked = False
    End Sub

#End Region

#Region " MeniLevo "
    ''' <summary>
    ''' Keys of the left-hand menu entries. Entries holding a single space sit between the groups of
    ''' keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sIzvestai() As String

        sIzvestai = New String() {"a-vnes_kor", "a-tipkartkor", " ", "a-nivocenikartkor",
                                  "a-cenkartkor", " ", "a-pregl_kor", "a-dnizv_kor", "a-spec_kor",
                                  "a-kart_kor", "a-speckomint_kor",
                                  "a-kart_preglfakt", "a-kart_preglkomint", " ",
                                  "a-kartprom", "a-kartupl",
                                  "a-kartupl_kom", "a-promkomintska_grupno", "a-grpuplkor",
                                  "a-prom_kartkor", "a-vnes_fakt_za_kom", " ",
                                  "a-kartdepoz", "a-izvdepoz"}
        Return sIzvestai
    End Function
#End Region

End Class
