' Builds an entry form on top of MaskOpst. The constructor reads many TekParam settings into
' fields, sets default document type codes on the passed BazaZapPrerab object, keeps it as
' MojRabNal and widens SirinaForma when needed. NacrtajEkran then lays out the header group,
' buttons and two item panels, and the Pomosen argument ("D") and several settings decide which
' fields appear. When TekParam.RabNalGenZap is set, the constructor starts a timer whose first
' tick switches it off and calls PrasajGenRabotenNalog, so that call runs once, after the
' constructor has finished.
Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    ''' <summary>
    ''' The timer is disabled before PrasajGenRabotenNalog is called, so the handler cannot run
    ''' again, even if that call pumps messages (for example by showing a dialog) while it runs.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        PrasajGenRabotenNalog()
    End Sub

    ''' <summary>
    ''' Settings are read into fields first, then the default document codes are set on LokObj. For
    ''' each code, a positive TekParam value is applied and then a non-empty Zemi value overrides
    ''' it. For example, zapisn_tipd_tros = 5 with Zemi.ZapisnTipDTros = "7" leaves "7".
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaZapPrerab, ByVal AktMoznost As String, ByVal Pomosen As String)
        MyBase.New(LokObj, True, AktMoznost)

        ' This is the base width. It becomes 1160 when the WHM10 condition below adds 220, and
        ' NacrtajEkran passes it to OpstiPodatociForma.
        SirinaForma = 940

        MapArtIma = False
        bZaokrSumaDok = 2
        bZaokrSumaDokDen = 0
        bZaokrStavkaDok = 2

        DefProizOrgTrosok = TekParam.ZemiInt("proiz_org_trosok")
        DefProizOrgTrosokZap = TekParam.ZemiInt("proiz_org_trosok_zap")
        DefProizOrgProiz = TekParam.ZemiInt("proiz_org_prima_prerab")
        DobavVoZPrerab = TekParam.ZemiStr("dobav_vo_zprerab")
        LotVoZPrerab = TekParam.ZemiStr("lot_vo_zprerab")
        PecEtikOrg = TekParam.ZemiStr("pec_etik_org")
        ProizSoBezDDVPazi = TekParam.ZemiStr("proiz_bez_dv")
        OrgZVKolTopli = TekParam.ZemiStr("ZP_OrgZVkolTopli")
        ' The list is split on commas with no trimming, so a space after a comma stays part of the
        ' next entry.
        acOrgZVKolTopli = OrgZVKolTopli.Split(","c)
        ' These values are trimmed so that surrounding whitespace in the stored setting does not
        ' affect later comparisons.
        ForsPrerabDokNetoTros = TekParam.ZemiStr("fors_prerab_DokNeto_Tros").Trim
        ForsPrerabDokNetoProiz = TekParam.ZemiStr("fors_prerab_DokNeto_Proiz").Trim()
        ZapTrosRokKontr = TekParam.ZemiStr("zap_tros_rokkontr").Trim
        KonfSirPakuv = 50
        bTekFaktor = 0
        bTekFaktor2 = 0
        bTekRokKontrDali = ""
        bProizRokKontrDali = ""
        bTrosRokKontrDali = ""
        bNabFifoOEProiz = ""
        PakuvMaska = TekParam.ZemiStr("pakuv_maska")
        PakuvMaskaZap = TekParam.ZemiStr("pakuv_maska_zap")
        TrosProsCena = TekParam.ZemiStr("tros_pros_cena")
        NabVoProdTros = TekParam.ZemiStr("zapisn_nab_vo_prod")
        NabVoProdProiz = TekParam.ZemiStr("zapisn_nab_vo_prod2")
        ZapisnPresmProd = TekParam.ZemiStr("zapisn_presm_prod")
        PlanCProizPredl = TekParam.ZemiStr("plan_c_proiz_predl")
        ZapisnDokCeNabavna = TekParam.ZemiStr("ZapisnDokCeNabavna")
        bPredlKojaCena = ""
        ZapisPriemTekc = TekParam.ZemiStr("zapis_priem_tekc")
        ZapisPrik1Tros = TekParam.ZemiStr("zapis_prik_1_tros")
        wMapArtPrerab = TekParam.ZemiStr("MapArtPrerab")
        AltKolicZaedMag = TekParam.ZemiStr("AltKolicZaedMag")
        resMat = ResNasi.ResMatDaj()
        PromSifraPrerab = TekParam.ZemiStr("prom_sifra_prerab")
        OgrVnsSamo1ArtProiz = TekParam.ZemiStr("Zapisn_OgrVnsSamo1ArtProiz")
        MoraDaImaPlanCena = TekParam.ZemiStr("MoraDaImaPlanCena")
        ' A value of zero or less leaves MojRabNal.DoBrojSledenZP untouched; it is applied only
        ' when positive, further down.
        bDoBrojSledenZP = TekParam.ZemiInt("OgrBrojZP")
        bZapisnNeVleziCena = TekParam.ZemiStr("ZapisnNeVleziCena")
        ' Both flags start True, and the ZapisnNeVleziCena checks below may turn them off.
        bVleziTroCena = True
        bVleziProCena = True
        bZapPrerabFors0Tros = TekParam.ZemiStr("zap_prerab_fors_0_tros")
        bZapPrerabKolicDat = TekParam.ZemiStr("zap_prerab_kolic_dat")
        bZapPrerabPrikCenaCinenje = TekParam.ZemiStr("zap_prerab_prik_cena_cinenje")
        bZapPrerabKarticiKnig = TekParam.ZemiStr("zap_prerab_kartici_knig")
        bZapPrerabForsCeni = TekParam.ZemiStr("zap_prerab_fors_ceni")
        ProvAzDokr = TekParam.ZemiStr("prov_az_dokr_zapprerab").Trim
        ProizLotFormatRL = TekParam.ZemiStr("ProizLotFormatRL")
        ZapPrerabProizLotOdTros = TekParam.ZemiStr("ZapPrerabProizLotOdTros")
        WHMKakovRokProiz = TekParam.ZemiStr("WHMKakovRokProiz")
        ZapPrerabProizLotOdTrosBroj = TekParam.ZemiStr("ZapPrerabProizLotOdTrosBroj")
        ZapPrerabProizLotOdBroj = TekParam.ZemiStr("ZapPrerabProizLotOdBroj")
        ZapPrerabZabraniIzmena = TekParam.ZemiStr("ZapPrerabZabraniIzmena").Trim
        OENeVleziZapTr = TekParam.ZemiStr("OENeVleziZapTr").Trim
        OENeVleziZapPr = TekParam.ZemiStr("OENeVleziZapPr").Trim
        ZPZabraniRazlKolic = TekParam.ZemiStr("ZPZabraniRazlKolic")
        bZbirKolicZaOE = TekParam.ZemiStr("ZbirKolicZaOE")

        InitializeComponent()

        ' NacrtajEkran reads this value to add the Pomosen-only fields and to swap the order of
        ' the two item panels.
        bPomosen = Pomosen

        Dim BrdokTros As Integer
        BrdokTros = TekParam.ZemiInt("zapisn_tipd_tros")
        If BrdokTros > 0 Then
            LokObj.StaviDefSifraDokTros = BrdokTros.ToString
        End If
        If Zemi.ZapisnTipDTros <> "" Then
            LokObj.StaviDefSifraDokTros = Zemi.ZapisnTipDTros
        End If
        Dim BrDokProiz As Integer
        BrDokProiz = TekParam.ZemiInt("zapisn_tipd_proiz")
        If BrDokProiz > 0 Then
            LokObj.StaviDefSifraDokProiz = BrDokProiz.ToString
        End If
        If Zemi.ZapisnTipDProiz <> "" Then
            LokObj.StaviDefSifraDokProiz = Zemi.ZapisnTipDProiz
        End If

        ' MojRabNal receives the object after its default document codes have been set.
        MojRabNal = LokObj

        If bDoBrojSledenZP > 0 Then
            MojRabNal.DoBrojSledenZP = bDoBrojSledenZP
        End If
        ' This is a case-sensitive substring test. "TP" clears both flags, while a lowercase "t"
        ' clears neither.
        If bZapisnNeVleziCena.IndexOf("T") >= 0 Then
            bVleziTroCena = False
        End If
        If bZapisnNeVleziCena.IndexOf("P") >= 0 Then
            bVleziProCena = False
        End If

        ' Any value already held is kept, and only an empty one falls back to "D".
        If bZapZaPrerabVredn = "" Then
            bZapZaPrerabVredn = "D"
        End If

        ' The extra 220 is added only when WHMNov10 is on and PocDatWHM10 is later than
        ' Konv.DefDatum.
        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            SirinaForma += 220
        End If

        ' The tolerance is loaded only when the setting is exactly "D", with no trimming;
        ' otherwise ZPTolerRazlKolic keeps its prior value.
        If ZPZabraniRazlKolic = "D" Then
            ZPTolerRazlKolic = TekParam.ZemiDec("ZPTolerRazlKolic")
        End If

        ' The same flag also makes NacrtajEkran add the m-brnal and polupr fields. The 400 ms
        ' delay defers PrasajGenRabotenNalog until after construction.
        If TekParam.RabNalGenZap Then
            bTimer = New System.Windows.Forms.Timer()
            bTimer.Interval = 400
            bTimer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Fields are placed by the DodPole helpers in call order. The header fields are added between
    ''' NovGroup(grboxOsn) and ZavrsiGroup(600), and the buttons and panels follow outside the
    ''' group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim PoK As New System.Windows.Forms.ToolTip
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-devkalk", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-SifOE", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
        DodPole("m-brdok", 6, lblBrRabNal, txtBrRabNal)
        DodPoleDesno("m-datdok", 8, lblDatDok, txtDatDok)
        NadoluTekMe(0.1)

        DodPoleOpis("m-SifPrima", 3, lblSifOEProiz, txtSifOEProiz, lblImeOrgProiz, 30)

        ' Only one of these right-side fields is added. When OrgZVKolTopli is non-empty,
        ' txtKolicTopli wins even if bPomosen is "D", and txtAltBrRN is then left out.
        If OrgZVKolTopli <> "" Then
            DodPoleDesno("m-koltopli", 6, lblKolicTopli, txtKolicTopli)
            lblKolicTopli.BringToFront()
        ElseIf bPomosen = "D" Then
            DodPoleDesno("m-vrska-rn", 6, lblAltBrRN, txtAltBrRN)
            lblAltBrRN.BringToFront()
        End If

        ' With the supplier field shown, its name label is fixed at 80 px wide and the description
        ' field shrinks from 30 to 10 and moves to the right.
        If DobavVoZPrerab = "D" Then
            DodPoleOpis("mp-Sifra_dob", 6, lblDobav, txtDobav, lblImeDobav, 15)
            lblImeDobav.AutoSize = False
            lblImeDobav.Width = 80
            lblImeDobav.Height += 10
            DodPoleDesno("m-opis", 10, lblOpis, txtOpis)

            NadoluTekMe(0.1)
        Else
            DodPole("m-opis", 30, lblOpis, txtOpis)
        End If

        If bPomosen = "D" Then
            DodPole("br-gotov-proizv", 2, lblBrGotovi, txtBrGotovi)
            DodPoleDesno("m-brvrab", 3, lblBrRab, txtBrRab)
            DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSifSmena, txtSifSmena, lblImeSmena, 10)
        End If

        ' Both polupr text boxes share lblPolupr. txtPoluprTros is placed 3 px to the right of
        ' txtPoluprProiz's right edge.
        If TekParam.RabNalGenZap Then
            DodPole("m-brnal", 6, lblBrojRabNal, lbltxtBrojRabNal)
            lbltxtBrojRabNal.Font = New Font(TekProm.fontTekLat, lbltxtBrojRabNal.Font.Size)
            DodPoleDesnoOpis("vlizl-polupr-proiz-tros", 2, lblPolupr, txtPoluprProiz, lblPoluprOpis, 7)
            lblPolupr.Left -= 85
            lblPolupr.AutoSize = True
            lblPoluprOpis.Text = resTek.GetStrRob("m-dod-dane")
            lblPoluprOpis.Left += 25
            DodPoleDesnoTxt(2, 2, lblPolupr, txtPoluprTros)
            txtPoluprTros.Left = txtPoluprProiz.Left + txtPoluprProiz.Width + 3
        End If

        ZavrsiGroup(600)
        ' After the group is closed, it is shifted 25 px up.
        grboxOsn.Top -= 25
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        ' The buttons and the checkbox below use fixed pixel positions starting at x = 630, not
        ' the DodPole layout.
        With cmdPredlDokPotr
            .Location = New Point(630, 105)
            .Size = New Size(175, 20)
            .Text = resTek.GetStrRob("cmd-prevz")
        End With
        Me.Controls.Add(cmdPredlDokPotr)
        cmdPredlDokPotr.TabStop = False

        With cmdPredlPoNar
            .Location = New Point(810, 105)
            .Size = New Size(100, 40)
            .Text = resTek.GetStrRob("cmd-od-nar")
            .TabStop = False
        End With
        Me.Controls.Add(cmdPredlPoNar)

        With cmdPresmCenaCini
            .Location = New Point(630, 130)
            .Size = New Size(175, 20)
            .Text = resTek.GetStrRob("presm-cena")
        End With
        ' The button is always configured, but it is added to the form only when
        ' Zemi.PresmCiniZapPrerab is "D".
        If Zemi.PresmCiniZapPrerab = "D" Then
            Me.Controls.Add(cmdPresmCenaCini)
            cmdPresmCenaCini.TabStop = False
        End If

        With cmdOdVaga
            .Location = New Point(915, 105)
            .Size = New Size(100, 20)
            .Text = resTek.GetStrRob("p-odvaga")
            .TabStop = False
        End With
        Me.Controls.Add(cmdOdVaga)

        With lblAvtPecEtik
            .Location = New Point(915, 130)
            .Size = New Size(105, 20)
            .Text = resTek.GetStrRob("p-avtpecetik")
        End With
        Me.Controls.Add(lblAvtPecEtik)

        With chAvtPecEtik
            ' Here x = 915 + 103 + 5 = 1023, just past the label, which spans 915 to 1020. The y
            ' of 129 is 1 px above the label to line the two up.
            .Location = New Point(915 + 103 + 5, 130 - 1)
            .TabStop = False
        End With
        Me.Controls.Add(chAvtPecEtik)

        txtSifOETros.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True
        lblImeDok.AutoSize = False
        lblImeNal.AutoSize = False


        ' The panels are opened and added in opposite orders. This changes their positions in
        ' Controls and so their z-order: with "D", pnlStavki2 comes first.
        If bPomosen = "D" Then
            OtvoriLista2(pnlStavki2)
            Me.Controls.Add(pnlStavki2)

            OtvoriLista(pnlStavki)
            Me.Controls.Add(pnlStavki)
        Else
            OtvoriLista(pnlStavki)
            Me.Controls.Add(pnlStavki)

            OtvoriLista2(pnlStavki2)
            Me.Controls.Add(pnlStavki2)
        End If

        ' This runs last, once every control has been created and added.
        PostaviNumParam()
        txtDatDok.ForsEnabled = True
    End Sub

End Class
