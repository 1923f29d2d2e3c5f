' Builds the filter screen for several report modes and runs the chosen report, with the mode
' string in KojIzv ("R", "KKK", "PNK", "PKM", or anything else, which the code handles as "N")
' deciding both the layout and the IzvKomerc routine that is called. NacrtajEkran adds only the
' controls that the current mode needs, and DrugoLoad fills their lists and defaults and then
' applies the user's privileges. IzvrsiPrikaz then reads every control into parameters and calls
' one report routine. KojIzv must be set before the drawing and loading overrides run, since both
' branch on it. The Validated and ValueChanged handlers keep paired inputs consistent, such as a
' single unit versus a group of units, or the "all" check box versus explicit dates.
Imports WTrgP.ModulTopRealiz
Imports Microsoft.VisualBasic
Imports wtrgp.UnvFunkcii
Imports System.Windows.Forms


Public Class PodgTopRealiz

    'Privilegii   **********************************
    Private cPrivFilt As PrivFilt
    '**********************************************

    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' StoricMaxSifArt is trimmed here. When it is not empty, DrugoLoad copies it into the upper
    ''' article bound txtArtDo.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' PocnuvaSo equal to "D" enables the chPocnuvaSo and txtKolkuMesta controls and the auto-check
    ''' in txtPodg_Validated. Any other value hides and disables them.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
    ''' <summary>
    ''' PoNetoCeni equal to "D" makes the price option without DDV the default for KKK, PKM and PNK.
    ''' Otherwise the option with tax is the default.
    ''' </summary>
    Private PoNetoCeni As String = TekParam.PoNetoCeni

    ''' <summary>
    ''' Holds the last trimmed code from txtSifraOd whose objects were loaded into lstObj. It lets
    ''' txtSifraOd_Validated skip a reload when the same code is validated again.
    ''' </summary>
    Private bBeseKom As String

    Private sKojIzv As String
    ''' <summary>
    ''' Starts as Da and is switched to Ne in DrugoLoad when the user lacks the NabavniCeni
    ''' privilege. Only the "R" report receives it.
    ''' </summary>
    Private PrikNabavni As modPodaci.DaNe = modPodaci.DaNe.Da

#Region "Propertis"

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

#End Region

#Region "Crtanje na GUI"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)


        InitializeComponent()


    End Sub

#End Region 'Crtanje na GUI

    Protected Overrides Function ImeInterno() As String
        ' The user name, the mode and the class name are concatenated, so each user and mode pair
        ' gets its own name. For example, user code U in mode "R" gives "URPodgTopRealiz".
        Return modPrv.ImeNaUserot & sKojIzv & "PodgTopRealiz"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' Any mode other than the four listed here falls through to the last title, in the same
        ' way as the final Else in IzvrsiPrikaz.
        If sKojIzv = "R" Then
            Return "REALIZACIJA SO RAZLIKA VO CENA"
        ElseIf sKojIzv = "KKK" Then
            Return "KOMERCIJALNA KARTICA NA KUPUVA^"
        ElseIf sKojIzv = "PNK" Then
            Return "PRODA@BA/NAPLATA PO KOMINTENT"
        ElseIf sKojIzv = "PKM" Then
            Return "PRODA@BA PO KOMERCIJALISTI PO MESECI"
        Else
            Return "NABAVKA SO ZASTAPENOST NA MAR@A"
        End If
    End Function

#Region "Crtanje na GUI"
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        ' The screen is laid out in two parts: a left tab control (pnlLev) and a right panel
        ' (pnlDesen). Controls that a mode skips here still exist and are still read in
        ' IzvrsiPrikaz, so for those modes the values set in DrugoLoad or the control defaults
        ' decide the parameters.
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '***** levi
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 410)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        '**********Osnoven

        NovContainer(MojTabOsnoven)
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)
        ' The record-limit box is drawn only for "R", and only TopRealiz receives txtZapisi.
        ' DrugoLoad defaults it to 100000.
        If sKojIzv = "R" Then
            DodPole("p-zapisi", 6, lblZapisi, txtZapisi)
        End If

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ZavrsiGroup(390)

        ' The choice between optKup and optObj is drawn for R, KKK and PNK only. optKup is checked
        ' here, so sKomObj defaults to Komintent in IzvrsiPrikaz.
        If sKojIzv <> "N" AndAlso sKojIzv <> "PKM" Then 'ne e nabavka
            NovGroupRadio(grboxKupObj, MojTabOsnoven, "prazen")
            DodPoleRadio("qwe", optKup)
            DodPoleRadio("qwe", optObj)
            optKup.Checked = True
            ZavrsiGroupRadio(190)
        End If

        ' Price-basis options are shown for the three modes whose routines take a KojaCena
        ' argument. One of them is always checked here, so IzvrsiPrikaz always maps a price for
        ' these modes.
        If sKojIzv = "KKK" OrElse sKojIzv = "PKM" OrElse sKojIzv = "PNK" Then
            NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
            DodPoleRadio("mp-So_danok", optSoDDV)
            DodPoleRadio("p-bez_ddv", optBezDDV)
            DodPoleRadio("p-bez_rab", optBezRab)
            DodPoleRadio("p-nps", optNPS)
            ZavrsiGroupRadio(190)
            If PoNetoCeni = "D" Then
                optBezDDV.Checked = True
            Else
                optSoDDV.Checked = True
            End If
            ' The optPoKomerc/optPoBrand grouping is drawn for KKK and PKM, but only
            ' KomercTopPoMes (PKM) receives the resulting Podr value.
            If Not KojIzv = "PNK" Then
                NovGroupRadio(grboxKojIzv, MojTabOsnoven, "p-prik")
                DodPoleRadio("p-po_komerc", optPoKomerc)
                DodPoleRadio("p-brand", optPoBrand)
                ZavrsiGroupRadio(190)
                optPoKomerc.Checked = True
            End If
        End If

        NovBezGroup()
        If sKojIzv = "R" Then
            DodPoleMe("prazen", 10, lblDanok, chDanok)
        End If
        If sKojIzv <> "KKK" Then
            DodPoleMe("prazen", 15, lblStavki, chStavki)
        End If


        If sKojIzv = "R" Then
            DodPoleMe("prazen", 15, lblPrikTezina, chPrikTezina)
        End If

        ZavrsiNovBezGroup()

        If sKojIzv = "R" Then
            NovGroupRadio(grboxProcMarza, MojTabOsnoven, "p-prik")
            DodPoleRadio("p-proc_ponab", optNabavna)
            DodPoleRadio("p-proc_poprod", optProdazna)

            ZavrsiGroupRadio(190)
        End If

        '**********Podelba
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        ' The five division filters in txtPod1 to txtPod5 are not drawn for KKK and PNK, because
        ' neither of those routines is passed them.
        If sKojIzv <> "KKK" AndAlso sKojIzv <> "PNK" Then
            NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
            ZavrsiGroup(390)
        End If

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        ' The document-type tab is drawn for every mode except "N". Its checked items become pfer,
        ' which NabMarza does not take.
        If sKojIzv = "R" OrElse sKojIzv = "KKK" OrElse KojIzv = "PNK" OrElse KojIzv = "PKM" Then
            '*** MojTab OD GORE DESNO - Tip Dokument
            NovTabEden("meni-TD", MojTabTret, MojTabCel)
            NovContainer(MojTabTret)
            NovBezGroup()
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            ZavrsiNovBezGroup()
        End If

        ' The extra-filter tab is omitted for KKK. KKK gets its type, rep and related fields on
        ' the right panel further down instead.
        If sKojIzv <> "KKK" Then
            '*** MojTab OD GORE DESNO - dodatni filtri
            NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
            NovContainer(MojTabVtor)
            NovBezGroup()
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

            If sKojIzv = "R" Then
                DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
            End If

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            ' Both prefix controls appear only when the PocnuvaSo parameter is "D", and never for
            ' PKM.
            If PocnuvaSo = "D" AndAlso sKojIzv <> "PKM" Then
                DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            If PocnuvaSo = "D" AndAlso Not sKojIzv = "PKM" Then
                DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            End If
            DodPoleMe("Lokacija", 10, lblLok, txtLok)

            If sKojIzv = "R" Then
                DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
                DodPoleMe("m-iznos", 8, lblIznos, txtIznosOd)
                DodPoleMeDesnoTxt(1, 8, lblIznos, txtIznosDo)
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            If sKojIzv = "PKM" Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrandDo, txtBrandDo, lblImeBrandDo, 10)
            End If

            ZavrsiNovBezGroup()

            ' This tab is drawn only for "R". It holds the current-stock unit filters
            ' (txtTZOrgEd/txtTZGOrgEd), the sales-point fields, the rep, the intermediary and the
            ' region list.
            If sKojIzv = "R" Then
                '*** MojTab OD GORE DESNO - dodatni filtri (RAZL, Tekovna Zaliha)
                NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
                NovContainer(MojTabPrv)
                NovGroup(grboxTekZal, MojTabPrv, "prazen")
                DodPole("prazen", 16, lblTekZal, chTekZal)
                DodPoleOpis("p-OE", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)
                DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtTZGOrgEd, lblTZGImeOrgEd, 10)
                ZavrsiGroup(390)
                NovBezGroup()

                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-prodmst"), 4, lblSifMst, txtSifMest, lblImeMst, 10)
                DodPoleMe(AltIm.NajdiOpcImeMaska("p-po_prodmst"), 14, lblPoProdMst, chPoProdMst)


                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
                DodPoleOpisMe("p-posr", 6, lblPosr, txtPosr, lblImePosr, 15)


                DodPoleMe("m-region", 12, lblReg, lstReg)

                ZavrsiNovBezGroup()
            End If

        End If

        NovContainer(pnlDesen)

        ' The grouping options are drawn for R and KKK. optArt exists only in R, so KKK defaults
        ' to optGr, and R defaults to optArt, which leaves sPodgrupa at "A" in IzvrsiPrikaz.
        If sKojIzv = "R" OrElse sKojIzv = "KKK" Then
            NovGroupRadio(grboxPoMes, pnlDesen, "p-prikaz_po")
            If sKojIzv <> "KKK" Then
                DodPoleRadio("p-art", optArt)
            End If
            DodPoleRadio("Grupa", optGr)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)

            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPod1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optPod2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optPod3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optPod4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optPod5)
            If sKojIzv = "KKK" Then
                optGr.Checked = True
            Else
                optArt.Checked = True
            End If
            ZavrsiGroupRadio(190)
        End If

        NovBezGroup()
        If sKojIzv = "R" Then
            DodPoleMe("prazen", 17, lblPoEdMera, chPoEdMera)
        Else
            NadoluTekMe(0.01)
        End If

        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)

        ' The customer-type list and the sort-order list lstPodr are drawn only for R and N, the
        ' two modes whose routines take TipKomer and kodPodr.
        If sKojIzv = "R" OrElse sKojIzv = "N" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
            NadoluTekMe(1.2)
        End If

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)

        If Not sKojIzv = "R" Then
            DodPoleMe("m-region", 12, lblReg, lstReg)
            NadoluTekMe(1.2)

        End If

        If sKojIzv = "R" OrElse sKojIzv = "N" Then
            DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        End If

        ' KKK, PKM and PNK get the type, rep, I/T code and type-code fields on the right panel,
        ' since KKK has no extra-filter tab. PKM and PNK also draw some of these on that tab.
        If sKojIzv = "KKK" OrElse sKojIzv = "PKM" OrElse KojIzv = "PNK" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        End If
        If Not sKojIzv = "PNK" Then
            DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        End If
        ' The object list is drawn for every mode except "N". Its selection becomes Filkojficear
        ' in IzvrsiPrikaz.
        If Not sKojIzv = "N" Then
            DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
        End If

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
#End Region 'Crtanje na GUI


    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the single-unit box, and NaknPoPotv puts it back there after each
        ' confirmation.
        Me.ActiveControl = txtOrgEd


        optKup.Text = modPrv.resTek.GetStrRob("m-kupuvac")
        optObj.Text = modPrv.resTek.GetStrRob("m-obj")
        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        ' Every firm except CALNOREL starts the period on the first day of the current year. CALNOREL keeps
        ' the control's own default.
        If KojaFirma <> "CALNOREL" Then
            txtOd.Value = DatVre.PrvDatumGod(Now())
        End If
        txtDenovi.Text = "10"
        ' These are the starting values for the day count and the record limit. Only "R" draws and
        ' uses the record-limit box.
        txtZapisi.Text = "100000"

        ' PopolniListi must run before the next line, because SetSelected(0) needs lstPodr to
        ' already have its two entries.
        PopolniListi()

        If sKojIzv = "R" OrElse sKojIzv = "N" Then
            lstPodr.SetSelected(0, True)
        End If

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstTipKup.Height = 60
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        ' Firm-specific defaults: MIA starts with chRazbij checked, CALNOREL with chPoEdMera.
        If KojaFirma = "MIA" Then
            chRazbij.CheckState = CheckState.Checked
        ElseIf KojaFirma = "CALNOREL" Then
            chPoEdMera.Checked = True
        End If
        chRazbij.Text = modPrv.resTek.GetStrRob("p-razbij")

        grboxTekZal.Text = UCase(grboxTekZal.Text)
        chTekZal.Text = modPrv.resTek.GetStrRob("p-prik_tekzal")

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")


        ' The document-type list is filled from the stored procedure first. Only then can
        ' CekirajOdLista check the default types parsed from the parameter.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblImeSifraOd.Left = lblSifra.Left

        lstObj.Height = 400
        lstObj.Visible = True


        grboxPrikazi.Top = 20
        grboxPrikazi.Left = 220

        ' An empty parameter leaves txtArtDo as it is. Otherwise the stored highest article code
        ' becomes the default upper bound.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' Both check boxes start checked, so bZema and Poeurozona stay Da in IzvrsiPrikaz unless
        ' the user clears them.
        chDanok.CheckState = CheckState.Checked
        chDanok.Text = modPrv.resTek.GetStrRob("mp-So_danok")

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = modPrv.resTek.GetStrRob("p-stavki")

        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = modPrv.resTek.GetStrRob("p-po_datvnes")

        chPocnuvaSo.Text = modPrv.resTek.GetStrRob("p-pocnuva_so")
        ' "6" matches the KolkuMesta default in IzvrsiPrikaz, and txtPodg_Validated auto-checks
        ' prefix matching only for codes shorter than this.
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = modPrv.resTek.GetStrRob("p-kolku_mesta")

        chPrikTezina.Text = modPrv.resTek.GetStrRob("p-prik_tez")

        chPoEdMera.Text = modPrv.resTek.GetStrRob("p-rekap_poedmera")

        PostaviDefSifBrand(txtBrandOd)

        ' txtIstTek starts as "I", and optProdazna checked makes blPrikPoNabCeni Ne by default.
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = modPrv.resTek.GetStrRob("p-ist_tek")
        optProdazna.Checked = True


        ' grboxProcMarza is placed level with grboxKupObj and 20 pixels to its right. Both groups
        ' exist on the R screen.
        grboxProcMarza.Top = grboxKupObj.Top
        grboxProcMarza.Left = grboxKupObj.Left + grboxKupObj.Width + 20
        grboxProcMarza.Text += " % " + modPrv.resTek.GetStrRob("m-DMarza")

        ' For CALNOREL, users without the sales-rep filter privilege cannot change the rep or the I/T
        ' choice.
        If KojaFirma = "CALNOREL" AndAlso modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.FiltPatnik) = "N" Then
            txtPat.ReadOnly = True
            txtIstTek.ReadOnly = True
        End If

        ' A user without the NabavniCeni privilege gets PrikNabavni = Ne, which is passed to
        ' TopRealiz.
        If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            PrikNabavni = DaNe.Ne
        End If

        IminjataPostavi()

        ' Privilege filters are applied last, after every control has been drawn, filled and
        ' renamed.
        PostaviPrivFilt()

    End Sub

    ''' <summary>
    ''' Gives the inputs short fixed Names with a prefix by kind: t for text boxes, dt for date
    ''' pickers, c for check boxes, o for option buttons, and olb for lstPodr.
    ''' </summary>
    Private Sub IminjataPostavi()

        'Osnoven
        txtOrgEd.Name = "tOrgEd"  'setiraj i ime
        txtGOrgEd.Name = "tGOrgEd"
        '
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtLok.Name = "tLok"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"

        'Drugo
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        optBezRab.Name = "oBezRab"
        optNPS.Name = "oNPS"
        optPoKomerc.Name = "oPoKomerc"
        optPoBrand.Name = "oPoBrand"

        chDanok.Name = "cDanok"
        chStavki.Name = "cStavki"
        chPrikTezina.Name = "cPrikTezina"

        optNabavna.Name = "oNabavna"
        optProdazna.Name = "oProdazna"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtTipKup.Name = "tTipKup"

        txtSifZbiren.Name = "tSifZbiren"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"

        txtSifraTip.Name = "tSifraTip"
        txtIznosOd.Name = "tIznosOd"
        txtIznosDo.Name = "tIznosDo"

        'Podelba
        txtBrandOd.Name = "tBrandOd"
        txtBrandDo.Name = "tBrandDo"

        'Razlika
        chTekZal.Name = "cTekZal"
        txtTZOrgEd.Name = "tTZOrgEd"
        txtTZGOrgEd.Name = "tTZGOrgEd"
        txtSifMest.Name = "tSifMest"

        txtPat.Name = "tPat"
        txtPosr.Name = "tPosr"

        optArt.Name = "oArt"
        optGr.Name = "oGr"
        optPodg.Name = "oPodg"
        optBrand.Name = "oBrand"

        optPod1.Name = "oPod1"
        optPod2.Name = "oPod2"
        optPod3.Name = "oPod3"
        optPod4.Name = "oPod4"
        optPod5.Name = "oPod5"

        lstPodr.Name = "olbPodr"

        txtIstTek.Name = "tIstTek"
        chRazbij.Name = "cRazbij"
        chPoProdMst.Name = "cPoProdMst"

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After each confirmation, focus returns to the same starting field that DrugoLoad sets.
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Fills lstPodr with two sort choices whose codes are both empty. IzvrsiPrikaz tells them
    ''' apart only by position: index 0 gives PoSifra and index 1 gives PoIme.
    ''' </summary>
    Private Sub PopolniListi()

        Dim arrPodr As New ArrayList

        ''2 objekti za prikazi: po sifra ili azbucen
        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        With arrPodr
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-azbucen"), ""))
        End With

        With lstPodr
            .DataSource = arrPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Gathers every filter into local values and calls one IzvKomerc routine chosen by sKojIzv.
    ''' Each routine takes a different subset: PrikNabavni goes only to R, Podr only to PKM, Gak
    ''' only to KKK, and KojaCena to KKK, PNK and PKM.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        ' bezPar is always True, so the tests written as "= bezPar" below are plain tests for
        ' True.
        Dim bezPar As Boolean = True
        Dim sBrand As String
        Dim dteOd As String = ""
        Dim dteDo As String = ""
        Dim PocKol As modPodaci.DaNe
        Dim sGrOrgEd As String
        Dim sPodgrupa As String
        Dim iKojPodr As Integer
        Dim LimitGrad As String
        Dim GorOrgIme As String
        Dim TipKomer As String
        Dim KojaCena As KojaCena
        Dim FromSoErr As String
        Dim sKomObj As KomintObjekt
        Dim sOrgEd As String
        Dim kodPodr As PodreduvanjeKomerc
        Dim Podr As Podreduvanje
        Dim sOdBr, ProdNab As String
        Dim PoProdMst, blPrOrgEdTekOE, KKKprikpoGrAr, bRazbij, blPrikPoNabCeni As modPodaci.DaNe
        Dim Patnikk As String
        Dim peddvED As modPodaci.DaNe
        Dim KolkuMesta As String
        Dim bZema, Poeurozona As modPodaci.DaNe
        Dim Gak As Integer
        Dim pfer, Filkojficear As String
        Dim sTZOrgEd As String = ""

        ' The defaults below apply whenever the matching control is unchecked or not drawn for the
        ' current mode.
        bRazbij = modPodaci.DaNe.Ne
        LimitGrad = lstGradovi.DajCekiraniPoNovo
        pfer = lstTipDokProd.DajCekiraniPoNovo
        TipKomer = ""
        ProdNab = "O"
        PoProdMst = modPodaci.DaNe.Ne
        Patnikk = lstReg.DajCekiraniPoNovo
        sPodgrupa = "A"
        bZema = modPodaci.DaNe.Da    'za So Danok
        Poeurozona = modPodaci.DaNe.Da
        blPrOrgEdTekOE = modPodaci.DaNe.Ne
        sOdBr = "D"
        PocKol = modPodaci.DaNe.Ne
        KolkuMesta = "6"
        KKKprikpoGrAr = modPodaci.DaNe.Ne
        peddvED = modPodaci.DaNe.Ne
        Podr = Podreduvanje.PoPatnik
        blPrikPoNabCeni = modPodaci.DaNe.Da
        Filkojficear = ""

        ' An object code of "0" is treated the same as no selection, so Filkojficear stays "".
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            Filkojficear = lstObj.SelektiranaSifra
        End If

        '************ Komercijal org ed vo tabot Osnovno

        If txtOrgEd.Text.Trim <> "" Then
            sOrgEd = txtOrgEd.Text.Trim
            GorOrgIme = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim objBazaGrOrg As New BazaGrOrg
            With objBazaGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = bezPar Then GorOrgIme = .DajNizaOrgEd
            End With
            ' FromSoErr is set only when a group of units is used. It joins the group code with
            ' its shown name.
            FromSoErr = txtGOrgEd.Text.Trim + " " + lblGImeOrgEd.Text.Trim
            sOrgEd = ""
        Else
            sOrgEd = ""
            GorOrgIme = lstOrgEd.DajCekiraniPoNovo
        End If


        ' The current-stock units follow the same priority without a list fallback. When both
        ' boxes are empty, sTZOrgEd stays "".
        If txtTZOrgEd.Text.Trim <> "" Then
            sTZOrgEd = txtTZOrgEd.Text.Trim
        ElseIf txtTZGOrgEd.Text.Trim <> "" And txtTZOrgEd.Text.Trim = "" Then
            Dim objBazaTZGrOrg As New BazaGrOrg
            With objBazaTZGrOrg
                If .Podigni(txtTZGOrgEd.Text, PodigniOpcii.Postoecki) = bezPar Then sTZOrgEd = .DajNizaOrgEd
            End With
        End If


        If txtGOrgEd.Text.Trim <> "" Then
            sGrOrgEd = txtGOrgEd.Text.Trim
        End If

        ' A typed type code is wrapped in single quotes, so 05 becomes '05'. Otherwise the checked
        ' entries of lstTipKup are used.
        If txtTipKup.Text.Trim <> "" Then
            TipKomer = "'" & txtTipKup.Text.Trim & "'"
        Else
            TipKomer = lstTipKup.DajCekiraniSoNavodnici()
        End If

        If sKojIzv = "R" OrElse sKojIzv = "N" Then
            ' The sort order is read from the list's TopIndex and then reselected. Index 0 maps to
            ' PoSifra and 1 to PoIme.
            iKojPodr = lstPodr.TopIndex
            lstPodr.SetSelected(iKojPodr, True)    'cekiranje na selectiniot item
            If lstPodr.TopIndex = 0 Then
                kodPodr = PodreduvanjeKomerc.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                kodPodr = PodreduvanjeKomerc.PoIme
            End If
        End If


        If optObj.Checked = True Then
            sKomObj = KomintObjekt.Objekt
        Else
            sKomObj = KomintObjekt.Komintent
        End If


        ' When "all" is checked, both dates stay "" and no period is passed. Changing either date
        ' clears chSite through the ValueChanged handlers.
        If chSite.Checked = False Then
            dteOd = Convert.ToString(txtOd.Value)
            dteDo = Convert.ToString(txtDo.Value)
        End If

        If txtBrandOd.Text.Trim <> "" Then
            sBrand = txtBrandOd.Text.Trim
        End If

        If chRazbij.CheckState = CheckState.Checked Then bRazbij = DaNe.Da
        If chPoProdMst.Checked = bezPar Then PoProdMst = DaNe.Da
        If chDanok.Checked = False Then bZema = DaNe.Ne
        If chStavki.Checked = False Then Poeurozona = DaNe.Ne
        If chTekZal.CheckState = CheckState.Checked Then blPrOrgEdTekOE = DaNe.Da
        ' sOdBr is "D" by default and "V" when chDatVnes is checked. A date change also clears
        ' chDatVnes.
        If chDatVnes.Checked = bezPar Then
            sOdBr = "V"
        End If
        If chPrikTezina.Checked = bezPar Then KKKprikpoGrAr = modPodaci.DaNe.Da
        If chPoEdMera.Checked = bezPar Then peddvED = DaNe.Da

        ' Only with prefix matching checked is the typed place count passed on. Otherwise PocKol
        ' stays Ne and KolkuMesta stays "6".
        If chPocnuvaSo.Checked = bezPar Then
            PocKol = modPodaci.DaNe.Da
            KolkuMesta = txtKolkuMesta.Text
        End If


        If optPoBrand.Checked = bezPar Then Podr = Podreduvanje.PoPodgr


        If optProdazna.Checked = bezPar Then blPrikPoNabCeni = modPodaci.DaNe.Ne


        ' The first checked option in this order sets the grouping code. When optArt is checked or
        ' nothing here is drawn, sPodgrupa keeps "A".
        If optPodg.Checked = True Then
            sPodgrupa = "P"
        ElseIf optGr.Checked = True Then
            sPodgrupa = "G"
        ElseIf optPod1.Checked Then
            sPodgrupa = "1"
        ElseIf optPod2.Checked = True Then
            sPodgrupa = "2"
        ElseIf optPod3.Checked = True Then
            sPodgrupa = "3"
        ElseIf optPod4.Checked = True Then
            sPodgrupa = "4"
        ElseIf optPod5.Checked = True Then
            sPodgrupa = "5"
        ElseIf optBrand.Checked = bezPar Then
            sPodgrupa = "B"
        End If


        ' The checked price option is mapped to a KojaCena value: with tax to Krajna, without DDV
        ' to SoRabat, without discount to Osnovna, and NPS to DeviznaNPS.
        If optSoDDV.Checked = bezPar Then
            KojaCena = KojaCena.Krajna
        ElseIf optBezDDV.Checked = True Then
            KojaCena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = True Then
            KojaCena = KojaCena.Osnovna
        ElseIf optNPS.Checked = True Then
            KojaCena = KojaCena.DeviznaNPS
        End If

        ' Gak is the year of the end date, for example 2 from a date in year 2. Only
        ' KomercKartKupuvac receives it.
        Gak = txtDo.Value.Year


        If sKojIzv = "R" Then
            IzvKomerc.TopRealiz(KadeIzv, sOrgEd, GorOrgIme, dteOd, dteDo, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, kodPodr, txtZapisi.Text.Trim, _
                       txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, TipKomer, sKomObj, sBrand, FromSoErr, txtPod1.Text.Trim, txtPod2.Text.Trim, bRazbij, _
                        txtSifZbiren.Text.Trim, sTZOrgEd, txtIznosOd.Text.Trim, txtIznosDo.Text.Trim, sGrOrgEd, LimitGrad, txtPat.Text.Trim, Filkojficear, pfer, txtPod3.Text, _
                        txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, PoProdMst, Patnikk, bZema, sPodgrupa, Poeurozona, blPrOrgEdTekOE, sOdBr, txtDrugo1.Text, _
                        txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, PocKol, KolkuMesta, KKKprikpoGrAr, txtPosr.Text, peddvED, blPrikPoNabCeni, PrikNabavni)

        ElseIf sKojIzv = "KKK" Then
            IzvKomerc.KomercKartKupuvac(KadeIzv, sOrgEd, GorOrgIme, dteOd, dteDo, txtSifraOd.Text, txtSifraDo.Text, txtTipKup.Text, txtDrugo1.Text, txtDrugo2.Text, bRazbij, LimitGrad, txtPat.Text.Trim, txtIstTek.Text, Filkojficear, pfer, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
                    txtSifraTip.Text, Patnikk, sOdBr, KojaCena, sPodgrupa, Gak)

        ElseIf sKojIzv = "PNK" Then

            IzvKomerc.PrdNplPoKomint(KadeIzv, sOrgEd, GorOrgIme, dteOd, dteDo, txtSifraOd.Text, txtSifraDo.Text, txtTipKup.Text, txtDrugo1.Text, txtDrugo2.Text, LimitGrad, txtPat.Text, txtIstTek.Text, _
                            Filkojficear, pfer, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtSifraTip.Text, Patnikk, sOdBr, KojaCena, sKomObj)

        ElseIf sKojIzv = "PKM" Then

            IzvKomerc.KomercTopPoMes(KadeIzv, sOrgEd, GorOrgIme, dteOd, dteDo, txtBrandOd.Text, txtBrandDo.Text, txtSifraOd.Text, txtSifraDo.Text, txtKom.Text.Trim, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, KojaCena, txtPod1.Text, txtPod2.Text, bRazbij, txtArtOd.Text, txtArtDo.Text, Filkojficear, LimitGrad, _
                txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, Patnikk, sOdBr, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPat.Text, txtIstTek.Text, Podr, pfer)
        Else

            ' Every mode not matched above, in practice "N", runs NabMarza with the sort order,
            ' the quoted type list and Poeurozona.
            IzvKomerc.NabMarza(KadeIzv, sOrgEd, GorOrgIme, dteOd, dteDo, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtSifraOd.Text, txtSifraDo.Text, kodPodr, txtKom.Text.Trim, txtGr.Text, txtPodg.Text, txtLok.Text, TipKomer, _
                      sBrand, txtPod1.Text.Trim, txtPod2.Text.Trim, bRazbij, LimitGrad, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, Patnikk, sOdBr, _
                      txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, Poeurozona)

        End If

    End Sub

    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        ' A typed type code unchecks the whole type list, so the box and the list are never both
        ' in effect.
        If txtTipKup.Text.Trim <> "" Then lstTipKup.Decekiraj()
    End Sub

    ''' <summary>
    ''' When the code in txtSifraOd changes, lstObj is cleared and, for a non-empty code, refilled
    ''' with that code's objects. The code is also copied into txtSifraDo, so the range covers just
    ''' that one code.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated

        Dim ActKomOd As String
        ActKomOd = txtSifraOd.Text.Trim

        ' If the same code is validated again, nothing reloads. An emptied box clears the list and
        ' the remembered code but leaves txtSifraDo as it was.
        If bBeseKom <> ActKomOd Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""

            If ActKomOd <> "" Then
                txtSifraDo.Text = ActKomOd

                UnvKomObj.KomObjZemi(ActKomOd, lstObj)
                bBeseKom = txtSifraOd.Text.Trim

            End If
        End If

    End Sub

#Region "RazloziTabVtor_Kontroli"
    ''' <summary>
    ''' A typed single unit is copied to the current-stock unit box, and both group boxes are
    ''' cleared, which keeps a single unit and a group mutually exclusive.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtTZOrgEd.Text = txtOrgEd.Text.Trim
            txtGOrgEd.Text = ""
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A typed group is mirrored into the current-stock group box, and both single-unit boxes are
    ''' cleared, which is the reverse of txtOrgEd_Validated.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If txtGOrgEd.Text.Trim <> "" Then
            txtTZGOrgEd.Text = txtGOrgEd.Text.Trim
            txtOrgEd.Text = ""
            txtTZOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Within the current-stock pair, a typed unit clears the group, and txtTZGOrgEd_Validated does
    ''' the reverse.
    ''' </summary>
    Private Sub txtTZOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZOrgEd.Validated

        If txtTZOrgEd.Text.Trim <> "" Then
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtTZGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZGOrgEd.Validated

        If txtTZGOrgEd.Text.Trim <> "" Then
            txtTZOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        ' When prefix matching is enabled, a subgroup code shorter than 6 characters checks
        ' chPocnuvaSo automatically. For example, "12" checks it and "123456" does not. This
        ' handler never unchecks it.
        If txtPodg.Text.Trim <> "" AndAlso Len(txtPodg.Text.Trim) < 6 AndAlso PocnuvaSo = "D" Then
            chPocnuvaSo.Checked = True
        End If
    End Sub
#End Region 'KrajRazloziTabVtor

    ''' <summary>
    ''' Any date edit means a real period is wanted, so the "all" and entry-date check boxes are
    ''' cleared. txtDo_ValueChanged does the same.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
        chDatVnes.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
        chDatVnes.Checked = False
    End Sub

    'Privilegii   **********************************
    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt()
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub
    '**************************************************
End Class
