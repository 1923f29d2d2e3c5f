''' <summary>
''' Collects the options for a stock report and starts it through IzvMater, with a layout that
''' depends on two switches: BrzaOdjava, read once in the constructor, and TekParam.SerBrDali, each
''' compared with "D". NacrtajEkran places the controls in a left panel and a three-tab right panel,
''' and DrugoLoad then sets defaults, positions and initial visibility. IzvrsiPrikaz turns the state
''' of the controls into DaNe, enumeration and string arguments. It calls IzvMater.OdjavaSerBr when
''' chKarticki is checked and IzvMater.Odjava otherwise. Event handlers keep competing inputs from
''' both being filled: one org unit versus a group of org units, a typed group or subgroup code
''' versus checked list entries, and date pickers versus their "all" checkboxes.
''' </summary>
Public Class PodgOdjava
    Inherits PodgOpst

    ''' <summary>
    ''' Parameter value read once. "D" leaves the bookkeeping-date range, the difference checkbox
    ''' and the grboxKoiArt group out of the layout, moves grboxCeni to the top of grboxPrik, and
    ''' makes IzvrsiPrikaz send SVSamoOWlez = Da.
    ''' </summary>
    Private BrzaOdjava As String

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        ' Every later test of the switch compares this stored copy with "D", so a change to the
        ' parameter after construction has no effect on this form.
        BrzaOdjava = TekParam.ZemiStr("BrzaOdjava")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Pomosni funkcii"

    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function

    ''' <summary>
    ''' Prefixes the current user name, so a user "X" gets the internal name "XOdjava", one per
    ''' user.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String

        Return modPrv.ImeNaUserot & "Odjava"

    End Function

    ''' <summary>
    ''' The layout helpers are used in open/close pairs (NovBezGroup…ZavrsiNovBezGroup,
    ''' NovGroup…ZavrsiGroup), and each Dod… call between them adds its control to the group and
    ''' container opened last. Reordering calls therefore moves controls between groups, not only up
    ''' or down.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)

        ' Org unit and group of org units are mutually exclusive: the Validated handlers of each
        ' field clear the other one.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo shares lblOd with txtOd and sits to its right, forming the from/to document-date
        ' range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite decides whether the document dates are sent at all; changing either date unchecks
        ' it.
        DodPoleMe("prazen", 12, lblch, chSite)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        ' chStavki is laid out only in serial-number mode, where it replaces chSoStavki as the
        ' source of ZaiStavki.
        If TekParam.SerBrDali = "D" Then
            DodPoleMe("prazen", 12, lblStavki, chStavki)
        End If
        ZavrsiNovBezGroup()

        NovGroupCheckBox(grboxPrik, pnlLev, "p-prik")

        DodPoleCheckBox("m-stavki", chSoStavki)
        DodPoleCheckBox("p-po_orged", chPoOrgEd)
        DodPoleCheckBox("p-so_vred_saldo", chVredSaldo)
        DodPoleCheckBox("p-vred_vlez", chVredVlez)
        ' Carry-over, popup documents and the difference option exist only without serial numbers;
        ' the difference option is also omitted in BrzaOdjava mode.
        If TekParam.SerBrDali <> "D" Then
            DodPoleCheckBox("p-vkl_pren", chPren)
            DodPoleCheckBox("vkl-dok-pop", chVklDokPop)
            If BrzaOdjava <> "D" Then DodPoleCheckBox("m-razlika", chPrikRazl)
        End If
        DodPoleCheckBox("p-dozv_nedozv", chDozvArt)
        If TekParam.SerBrDali <> "D" Then
            DodPoleCheckBox("zemi_prod_do_denes", chProdDoDenes)
        End If
        ZavrsiGroupRadio(190)

        ' This group is built only when neither switch is "D". DrugoLoad hides it, and chPrikRazl
        ' shows it.
        If TekParam.SerBrDali <> "D" Then
            If BrzaOdjava <> "D" Then
                NovGroupRadio(grboxKoiArt, pnlLev, "m-razlika")
                DodPoleRadio("m-za_site", optSite)
                DodPoleRadio("prazen", optNeNula)
                DodPoleRadio("prazen", optPoz)
                DodPoleRadio("prazen", optNeg)
                ZavrsiGroupRadio(190)
            End If
        End If

        NovGroupRadio(grboxCeni, pnlLev, "meni-cena")
        DodPoleRadio("p-prod_cena", optProdC)
        DodPoleRadio("p-posl_nab", optPoslNabC)
        DodPoleRadio("p-pros_nab", optProsNabC)
        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxPodred, pnlLev, "p-podr")
        DodPoleRadio("Sifra", rbSifra)
        DodPoleRadio("Ime", rbIme)
        ' Ordering by code is the default; IzvrsiPrikaz maps rbSifra to PoSifra and anything else
        ' to PoIme.
        rbSifra.Checked = True
        ZavrsiGroupRadio(190)

        ' The right panel holds a tab control with three tabs: the main options, groups and
        ' subgroups, and the seven article divisions.
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 565)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovGroupRadio(grboxSelect, MojTabOsnoven, "p-DDV")
        DodPoleRadio("p-da", rbDDVDa)
        DodPoleRadio("p-ne", rbDDVNe)
        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxKojPromet, MojTabOsnoven, "meni-art")
        DodPoleCheckBox("mm-siteart", chSiteArt)
        DodPoleRadio("bezogl-prom", optBezOglProm)
        DodPoleRadio("p-art_sopromet", optSoPromet)
        DodPoleRadio("bez-izlez", optBezPromet)
        DodPoleRadio("samo-so-izlez", optSamoIzlez)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        NadoluTekMe(-3)

        ' The bookkeeping-date range and its "all" checkbox chSite1 are laid out only when
        ' BrzaOdjava is not "D".
        If BrzaOdjava <> "D" Then
            DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
            DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
            DodPoleMe("prazen", 12, lblch1, chSite1)
        End If

        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ' This overload adds a second label, lblDodAktArt, with its own text key. The txtAktArt
        ' value is passed trimmed to Odjava.
        DodPoleMe("p-dozv_nedozv", 2, lblAktArt, txtAktArt, lblDodAktArt, "m-dod-dane")
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        ' Serial-number mode adds the card, export and serial-range fields. Without it,
        ' chDobOdKatart is shown instead; it drives NeDozvArt.
        If TekParam.SerBrDali = "D" Then
            DodPoleMe("prazen", 18, lblKarticki, chKarticki)
            DodPoleMe("prazen", 18, lblExportTxt, chExportTxt)
            DodPoleMe("p-serbr", 7, lblSerBr, txtSerBrOd)
            DodPoleMeDesnoTxt(1, 7, lblSerBr, txtSerBrDo)
        Else
            DodPoleMe("prazen", 15, lblDobOdKatart, chDobOdKatart)
        End If
        DodPoleMe("prazen", 17, lblSiteAktivni, chSiteAktivni)
        ' lstPodr is laid out here but hidden by DrugoLoad and shown only while chKarticki is
        ' checked.
        DodPoleMe("p-podr", 13, lblPodr, lstPodr)
        DodPoleOpisMe("p-divizija", 4, lblDiv, txtDiv, lblImeDiv, 20)
        DodPoleOpisMe("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 20)

        ZavrsiNovBezGroup()

        NovTabEden(AltIm.NajdiOpcImeMaska("p-gr_podg"), MojTabGrPodg, MojTabCel)

        NovContainer(MojTabGrPodg)

        NovBezGroup()
        ' Each typed code has a checked list below it. Whichever of the two is validated last
        ' clears the other.
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleMe("prazen", 17, lblGrupa1, lstGrupa)
        NadoluTekMe(2.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("prazen", 17, lblPodg1, lstPodg)
        NadoluTekMe(2.5)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabPodelba, MojTabCel)

        NovContainer(MojTabPodelba)

        ' The seven division fields are passed to both report calls in the same order, txtDrugo1
        ' to txtDrugo7.
        NovGroup(grboxPodArt, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        chSite1.Text = resTek.GetStrRob("p-check")
        lblDa.Text = resTek.GetStrRob("p-da")
        lblNe.Text = resTek.GetStrRob("p-ne")
        chSite.Text = resTek.GetStrRob("p-check")
        rbDDVDa.Checked = True

        ' Both "from" dates default to DatVre.PrvDatumGod(Now). If assigning a value raises
        ' ValueChanged, the handlers below uncheck chSite and chSite1. That is why chSite1 is
        ' checked again only after its date is set.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked

        ' A non-empty restriction pins the org unit and locks both org fields. Otherwise the
        ' default org unit is used first, then the default group, and finally "1". Text set from
        ' code does not run the Validated handlers, so chPoOrgEd stays hidden as set below.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If
        chVred.CheckState = CheckState.Checked
        chVred.Text = resTek.GetStrRob("p-vrednosti")
        chVredSaldo.CheckState = CheckState.Checked
        chSoStavki.CheckState = CheckState.Checked
        ' Stays hidden until a non-empty group of org units is validated.
        chPoOrgEd.Visible = False

        UnvFunkcii.PostaviDefSifBrand(txtBrand)

        chStavki.Text = resTek.GetStrRob("m-stavki")

        chKarticki.Text = resTek.GetStrRob("p-so_serbr")
        chExportTxt.Text = resTek.GetStrRob("p-za_exp_txt")

        ' The serial-range fields start hidden; chKarticki_CheckStateChanged shows them.
        chExportTxt.Visible = False
        txtSerBrOd.Visible = False
        txtSerBrDo.Visible = False
        lblSerBr.Visible = False

        chPren.Checked = True
        ' This default matters even when grboxKoiArt is hidden or was never laid out. IzvrsiPrikaz
        ' reads optNeNula regardless of visibility, so KoiArt is sent as NeNula unless the user
        ' picks another option.
        optNeNula.Checked = True

        Dim zitoVVoOdjava As String

        ' grboxKoiArt is placed beside grboxPrik at the same top and stays hidden until chPrikRazl
        ' is checked.
        grboxPrik.Top -= 10
        grboxKoiArt.Top = grboxPrik.Top
        grboxKoiArt.Left = grboxPrik.Left + grboxPrik.Width + 10
        grboxKoiArt.Visible = False
        optNeNula.Text = "<> 0"
        optPoz.Text = "> 0"
        optNeg.Text = "< 0"

        chDobOdKatart.Text = resTek.GetStrRob("p-dob_od_katart")
        chDobOdKatart.Checked = True

        ' Fills the two-entry ordering list used in card mode.
        PopolniListiSerBr()

        With lstPodr
            .Height += 5
        End With

        lstPodr.Visible = False
        lblPodr.Visible = False

        ' PodrComboPoIme holds letters: "G" switches the group list to ImePaSifra and "P" the
        ' subgroup list. "GP" affects both, and a string with neither letter uses the plain fill
        ' for both.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If
        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If


        lstGrupa.Height = 100
        lstPodg.Height = 100

        optProdC.Checked = True
        ' Without BrzaOdjava, grboxCeni is moved up by 200. With it, grboxKoiArt is absent, so the
        ' price group takes the top of grboxPrik.
        If BrzaOdjava <> "D" Then
            grboxCeni.Top -= 200
        Else
            grboxCeni.Top = grboxPrik.Top
        End If
        grboxCeni.Left = grboxPrik.Left + grboxPrik.Width + 10
        grboxPodred.Top = grpKadePrikazi.Top
        grboxPodred.Left = grboxCeni.Left

        chSiteAktivni.Text = resTek.GetStrRob("p-samo-aktivni")

        optBezOglProm.Checked = True

        With lblAktArt
            .Width += 8
        End With
        grboxSelect.Left = grboxSelect.Left - 5
        grboxKojPromet.Left = grboxSelect.Left + grboxSelect.Width + 5
        grboxKojPromet.Top = grboxSelect.Top
        chVklDokPop.Checked = True

        ' Renaming must run after all controls exist, so it comes at the end of loading.
        IminjataPostavi()

        ' For one FirmaRPT value, unless this config key returns "N", the active-articles filter
        ' is forced to "D" and locked together with chSiteAktivni.
        zitoVVoOdjava = Zemi.ZemiKonfig("BrinoToZabranaVoOdjava")

        If TekParam.FirmaRPT = "VANE" AndAlso zitoVVoOdjava <> "N" Then
            txtAktArt.Text = "D"
            txtAktArt.Enabled = False
            chSiteAktivni.Checked = True
            chSiteAktivni.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Gives the listed controls fixed short Name values, replacing their designer names; controls
    ''' not listed keep their original names.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        lstPodr.Name = "olbPodr"
        grboxKoiArt.Name = "gKoiAt"
        rbDDVDa.Name = "oDDVDa"
        rbDDVNe.Name = "oDDVNe"
        chSoStavki.Name = "cSoStavki"
        chPoOrgEd.Name = "cPoOrgEd"
        chVredSaldo.Name = "cVredSaldo"
        chVredVlez.Name = "cVredVlez"
        chPren.Name = "cPren"
        chPrikRazl.Name = "cPrikRazl"
        chDozvArt.Name = "cDozvArt"
        rbSifra.Name = "oSifra"
        rbIme.Name = "oIme"
        chDobOdKatart.Name = "cDobOdKatart"
        txtBrand.Name = "tBrand"
        txtSifZbiren.Name = "tSifZbiren"
        optProdC.Name = "oProdC"
        optPoslNabC.Name = "oPoslNabC"
        optProsNabC.Name = "oProsNabC"
        chSiteAktivni.Name = "cSiteAktivni"
        chProdDoDenes.Name = "cProdDoDenes"
        optBezOglProm.Name = "oBezOglProm"
        optSoPromet.Name = "oSoPromet"
        optBezPromet.Name = "oBezPromet"
        optSamoIzlez.Name = "oSamoIzlez"
        chSiteArt.Name = "cSiteArt"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        chVklDokPop.Name = "cVklDokPop"
        txtDiv.Name = "tDiv"


    End Sub

    ''' <summary>
    ''' Both entries have an empty code, so only the position matters. IzvrsiPrikaz orders by client
    ''' for index 0, or for no selection (-1), and by date for any higher index.
    ''' </summary>
    Private Sub PopolniListiSerBr()

        Dim Pod As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With Pod
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
        End With

        With lstPodr
            .DataSource = Pod
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After the report is confirmed, focus returns to the org-unit field, as on load.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height comes from ZgolemenaVisina with a Single factor of 2.9.
        Return ZgolemenaVisina(2.9!)
    End Function

#End Region

    ''' <summary>
    ''' Each flag starts at a fixed default and is overwritten only when its control says otherwise.
    ''' The result goes to exactly one of two report calls, chosen by chKarticki.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        ' Checkbox and radio states are compared with this constant, so "= RezultatTocno" means
        ' "is checked".
        Const RezultatTocno As Boolean = True

        ''Priprema na promenlivitie koj BrzaOdjava ne moze da go iskoristi
        Dim OdDatVred, PoDatVred, OdDatNal, PoDatNal As String

        'parametri od forma
        Dim SamoNaVred As DaNe
        Dim SIItem As DaNe
        Dim StavkiSoVred As DaNe
        Dim SoDatum As Podreduvanje
        Dim DozvArt As DaNe            ''V ArtKrit
        Dim NeDozvArt As DaNe          ''V ArtKrit
        Dim VredSaldo As DaNe               ''V p-vredn
        Dim KoiArt As KojaZaliha       ''V ArtKoi
        Dim ZaiStavki As DaNe          ''V cKarStavki
        Dim KakovRep As KakovReport    ''V-KakoDetRep
        Dim GrupiCekirani As String    ''V-Grupi
        Dim PodgrupiCekirani As String ''V-Podgrupi
        Dim PrikKoiArt As DaNe         ''V-KoiArt
        Dim PrikOrgEdUsoga As DaNe
        Dim SoSerBr As DaNe            ''V-SoSerBr
        Dim ProsCena As KojaCena       ''V-NCenaPos
        Dim SoDDV As DaNe              ''V-DDV
        Dim ProdDoDenes As DaNe        ''V-IsProdDoDenes
        Dim SVSamoOWlez As DaNe        ''V-SVOdniva Samo OdWlez
        Dim ImaDodatni As DaNe         ''V-SoDodatni 
        Dim DvaKoloni As DaNe          ''V-DvaKoloniFV 
        Dim RedSoIzlez, KakovoSoIzlez As String
        Dim TipPerCen As String

        'Inicijalni vrednosti
        SamoNaVred = DaNe.Ne
        ' Most flags start at Ne. DvaKoloni, NeDozvArt and ImaDodatni start at Da and are turned
        ' off only by an unchecked chPren, chDobOdKatart or chVklDokPop.
        VredSaldo = DaNe.Ne
        ZaiStavki = DaNe.Ne
        PrikOrgEdUsoga = DaNe.Ne
        KakovRep = KakovReport.Standarden
        StavkiSoVred = DaNe.Ne

        SIItem = DaNe.Ne

        DvaKoloni = DaNe.Da

        PrikKoiArt = DaNe.Ne

        KoiArt = KojaZaliha.Site

        ' Checked list entries are read first, as built by DajCekiraniPoNovo.
        GrupiCekirani = lstGrupa.DajCekiraniPoNovo()
        PodgrupiCekirani = lstPodg.DajCekiraniPoNovo()

        DozvArt = DaNe.Ne
        NeDozvArt = DaNe.Da

        SoSerBr = DaNe.Ne

        ProsCena = KojaCena.Krajna

        ProdDoDenes = DaNe.Ne

        ''Dali ima garancii za ovoj report
        SVSamoOWlez = DaNe.Ne

        KakovoSoIzlez = ""
        RedSoIzlez = ""

        ImaDodatni = DaNe.Da

        TipPerCen = txtTipPerCen.Text

        'Odreduvanje vrednosti na promenlivit od formata
        If txtPodg.Text <> "" Then PodgrupiCekirani = txtPodg.Text
        ' A typed code replaces the checked-list value, so if both are somehow filled the text
        ' wins. Only Odjava gets these combined values; OdjavaSerBr receives txtGr and txtPodg
        ' directly.
        If txtGr.Text <> "" Then GrupiCekirani = txtGr.Text

        If chDozvArt.Checked = RezultatTocno Then DozvArt = DaNe.Da
        ' Where chDobOdKatart is not laid out (serial-number mode), it keeps the Checked = True
        ' set in DrugoLoad, so NeDozvArt stays Da.
        If chDobOdKatart.Checked = False Then NeDozvArt = DaNe.Ne

        If chSiteAktivni.Checked = RezultatTocno Then SoSerBr = DaNe.Da

        ' The price option defaults to Krajna (optProdC). The last-purchase option gives NabCena
        ' and the average-purchase option gives NNabCena.
        If optPoslNabC.Checked = RezultatTocno Then
            ProsCena = KojaCena.NabCena
        ElseIf optProsNabC.Checked = RezultatTocno Then
            ProsCena = KojaCena.NNabCena
        End If

        ' In card mode the ordering comes from lstPodr's index and ZaiStavki from chStavki.
        ' Otherwise the ordering comes from rbSifra/rbIme and ZaiStavki from chSoStavki.
        If chKarticki.Checked = RezultatTocno Then
            If lstPodr.SelectedIndex <= 0 Then
                SoDatum = Podreduvanje.PoKomintent
            Else
                SoDatum = Podreduvanje.PoDatum
            End If
            If chStavki.Checked = RezultatTocno Then
                ZaiStavki = DaNe.Da
            Else
                ZaiStavki = DaNe.Ne
            End If
        Else
            If rbSifra.Checked = RezultatTocno Then
                SoDatum = Podreduvanje.PoSifra
            Else
                SoDatum = Podreduvanje.PoIme
            End If
            If chSoStavki.CheckState = CheckState.Checked Then ZaiStavki = DaNe.Da
        End If

        If rbDDVDa.Checked = RezultatTocno Then
            SoDDV = DaNe.Da
        Else
            SoDDV = DaNe.Ne
        End If

        'Vo slucaj da ne se cekiralo krajnica se pravat ostanatite reportingsoodvetnite vrednosti
        If chSite.CheckState = CheckState.Unchecked Then ''Ako e unchecked toa vo kontrolot, ako e !checked e za objekt
            ' Runs only when chSite is unchecked. If it is checked, OdDatVred and PoDatVred are
            ' never assigned and are passed as Nothing.
            OdDatVred = Convert.ToString(txtOd.Value)
            PoDatVred = Convert.ToString(txtDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            ' In BrzaOdjava mode these fields are not laid out and chSite1 is checked on load, so
            ' OdDatNal and PoDatNal normally stay Nothing.
            OdDatNal = Convert.ToString(txtDatNalOd.Value)
            PoDatNal = Convert.ToString(txtDatNalDo.Value)
        End If

        If chVred.Checked = RezultatTocno Then SamoNaVred = DaNe.Da
        If chVredSaldo.Checked = RezultatTocno Then VredSaldo = DaNe.Da
        If chPoOrgEd.Checked = RezultatTocno Then PrikOrgEdUsoga = DaNe.Da
        ' Any non-blank group of org units switches to the detailed report. A value of spaces
        ' trims to empty and keeps Standarden.
        If txtGOrgEd.Text.Trim <> "" Then KakovRep = KakovReport.Detalen
        If chVredVlez.Checked = RezultatTocno Then StavkiSoVred = DaNe.Da
        If chExportTxt.Checked = RezultatTocno Then SIItem = DaNe.Da
        If chPren.Checked = False Then DvaKoloni = DaNe.Ne


        If chPrikRazl.Checked = RezultatTocno Then PrikKoiArt = DaNe.Da

        ' The first checked option wins. optSite checks none of these branches and leaves the
        ' default KojaZaliha.Site.
        If optNeNula.Checked = RezultatTocno Then
            KoiArt = KojaZaliha.NeNula
        ElseIf optPoz.Checked = RezultatTocno Then
            KoiArt = KojaZaliha.Pozitivni
        ElseIf optNeg.Checked = RezultatTocno Then
            KoiArt = KojaZaliha.Negativni
        End If

        If chProdDoDenes.Checked = RezultatTocno Then ProdDoDenes = DaNe.Da
        If BrzaOdjava = "D" Then SVSamoOWlez = DaNe.Da

        ' Movement filter codes: "P" with movement, "N" without issue, "I" issue only.
        ' optBezOglProm leaves the empty default.
        If optSoPromet.Checked = RezultatTocno Then
            KakovoSoIzlez = "P"
        ElseIf optBezPromet.Checked = RezultatTocno Then
            KakovoSoIzlez = "N"
        ElseIf optSamoIzlez.Checked = RezultatTocno Then
            KakovoSoIzlez = "I"
        End If
        ' chSiteArt overrides any movement code with an empty one and adds RedSoIzlez = "D"; its
        ' handler also selects optBezOglProm.
        If chSiteArt.Checked = RezultatTocno Then
            KakovoSoIzlez = ""
            RedSoIzlez = "D"
        End If

        If chVklDokPop.Checked = False Then ImaDodatni = DaNe.Ne

        ' The serial-number call takes the org unit trimmed, the raw group and subgroup text, the
        ' serial range and the export flag. It takes none of the price, VAT, value or movement
        ' flags.
        If chKarticki.Checked = RezultatTocno Then
            IzvMater.OdjavaSerBr(KadeIzv, txtOrgEd.Text.Trim, OdDatVred, PoDatVred, txtArtOd.Text, txtArtDo.Text, txtKom.Text, _
                                ZaiStavki, txtGr.Text, txtPodg.Text, txtGOrgEd.Text, txtSerBrOd.Text, txtSerBrDo.Text, _
                                SIItem, SoDatum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, _
                                txtDiv.Text.Trim)
        Else
            IzvMater.Odjava(KadeIzv, txtOrgEd.Text, OdDatVred, PoDatVred, SoDatum, SoDDV, txtArtOd.Text, txtArtDo.Text, OdDatNal, PoDatNal, txtKom.Text, GrupiCekirani, PodgrupiCekirani, txtLok.Text, SamoNaVred, VredSaldo, txtGOrgEd.Text, ZaiStavki, KakovRep, txtBrand.Text, PrikOrgEdUsoga, StavkiSoVred, DvaKoloni, PrikKoiArt, KoiArt, DozvArt, NeDozvArt, txtSifZbiren.Text, ProsCena, SoSerBr, ProdDoDenes, SVSamoOWlez, RedSoIzlez, KakovoSoIzlez, txtAktArt.Text.Trim, _
                            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, ImaDodatni, txtDiv.Text.Trim _
                            , TipPerCen)
        End If

    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Any edit of either document date unchecks "all", so the edited range is actually sent.
        chSite.Checked = False
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        ' Same rule for the bookkeeping-date range and chSite1.
        chSite1.Checked = False
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' Entering an org unit clears the group, hides and unchecks chPoOrgEd, and restores the
        ' active-articles fields. chDozvArt is shown only outside card mode. An empty value
        ' changes nothing.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            chPoOrgEd.Visible = False
            chPoOrgEd.Checked = False
            chDozvArt.Visible = Not chKarticki.Checked
            lblAktArt.Visible = True
            txtAktArt.Visible = True
            lblDodAktArt.Visible = True
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        ' A group clears the org unit, and checks chPoOrgEd so PrikOrgEdUsoga becomes Da. It also
        ' unchecks and hides chDozvArt and hides the active-articles fields. Hiding txtAktArt does
        ' not clear it, so text typed earlier is still passed to Odjava.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            chPoOrgEd.Visible = True
            chPoOrgEd.Checked = True
            chDozvArt.Checked = False
            chDozvArt.Visible = False
            lblAktArt.Visible = False
            txtAktArt.Visible = False
            lblDodAktArt.Visible = False
        Else
            chPoOrgEd.Visible = False
            chPoOrgEd.Checked = False
            chDozvArt.Visible = True
        End If

    End Sub

    Private Sub chKarticki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKarticki.CheckStateChanged

        Const RezultatTocno As Boolean = True

        ' Outside serial-number mode the box is forced off. Unchecking a checked box here raises
        ' this event again, so the unchecked branch runs in the nested call and again in this one.
        If TekParam.SerBrDali <> "D" Then chKarticki.Checked = False

        ' Card mode swaps the visible controls: it hides the display, ordering, VAT, price and
        ' summary-code options and the group/subgroup lists (clearing their checks). It shows the
        ' serial range, export, chStavki (checked) and the ordering list. Leaving card mode does
        ' not restore the cleared checks.
        If chKarticki.Checked = RezultatTocno Then
            grboxPrik.Visible = False
            grboxPodred.Visible = False
            grboxSelect.Visible = False
            lblDatNalOd.Visible = False
            txtDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            chVred.Visible = False
            chSite1.Visible = False
            chStavki.Visible = True
            chStavki.Checked = True
            lblLok.Visible = False
            txtLok.Visible = False
            chExportTxt.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True
            lblSerBr.Visible = True
            lstPodr.Visible = True
            lblPodr.Visible = True
            lblGrupa1.Visible = False
            lstGrupa.Decekiraj()
            lstGrupa.Visible = False
            lblPodg1.Visible = False
            lstPodg.Decekiraj()
            lstPodg.Visible = False
            chDozvArt.Visible = False
            txtSifZbiren.Visible = False
            lblImeSifZbiren.Visible = False
            lblSifZbiren.Visible = False

            grboxCeni.Visible = False
        Else
            grboxPrik.Visible = True
            grboxPodred.Visible = True
            grboxSelect.Visible = True
            lblDatNalOd.Visible = True
            txtDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            chVred.Visible = True
            chSite1.Visible = True
            lblLok.Visible = True
            txtLok.Visible = True
            chStavki.Visible = False
            chExportTxt.Checked = False
            chExportTxt.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            lblSerBr.Visible = False
            lstPodr.Visible = False
            lblPodr.Visible = False
            lblGrupa1.Visible = True
            lstGrupa.Visible = True
            lblPodg1.Visible = True
            lstPodg.Visible = True
            ' chDozvArt comes back only when no group of org units is set, matching the rule in
            ' txtGOrgEd_Validated.
            If txtGOrgEd.Text = "" Then chDozvArt.Visible = True
            txtSifZbiren.Visible = True
            lblImeSifZbiren.Visible = True
            lblSifZbiren.Visible = True

            grboxCeni.Visible = True
        End If

    End Sub

    Private Sub chPrikRazl_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikRazl.CheckedChanged

        ' grboxKoiArt is shown exactly while the difference option is checked.
        If chPrikRazl.Checked = True Then
            grboxKoiArt.Visible = True
        Else
            grboxKoiArt.Visible = False
        End If

    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        ' A typed subgroup code clears the list checks, since IzvrsiPrikaz would let the text
        ' override them anyway.
        If txtPodg.Text <> "" Then lstPodg.Decekiraj()

    End Sub

    Private Sub txtGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGr.Validated

        If txtGr.Text <> "" Then lstGrupa.Decekiraj()

    End Sub

    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated

        ' The reverse rule: checking list entries clears the typed group code. It runs on
        ' Validated, so only when focus leaves the list.
        If lstGrupa.DaliECekirano = True Then txtGr.Text = ""

    End Sub

    Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated

        If lstPodg.DaliECekirano = True Then txtPodg.Text = ""

    End Sub

    Private Sub chProdDoDenes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chProdDoDenes.CheckedChanged

        ' "Sales up to today" hides the price options and freezes txtDo at its current value.
        grboxCeni.Visible = Not chProdDoDenes.Checked
        txtDo.Enabled = Not chProdDoDenes.Checked

        If BrzaOdjava <> "D" Then
            lblDatNalOd.Visible = Not chProdDoDenes.Checked
            txtDatNalOd.Visible = Not chProdDoDenes.Checked
            txtDatNalDo.Visible = Not chProdDoDenes.Checked
            lblch1.Visible = Not chProdDoDenes.Checked
            chSite1.Visible = Not chProdDoDenes.Checked
            chPrikRazl.Visible = Not chProdDoDenes.Checked
            grboxKoiArt.Visible = Not chProdDoDenes.Checked
        End If

        ' chSite is unchecked and then disabled, so the date range is always sent in this mode. If
        ' chPrikRazl was unchecked, checking it runs chPrikRazl_CheckedChanged, which shows
        ' grboxKoiArt again after the line above hid it.
        If chProdDoDenes.Checked = True Then
            chSite.Checked = False
            If BrzaOdjava <> "D" Then chPrikRazl.Checked = True
        End If

        chSite.Enabled = Not chProdDoDenes.Checked

    End Sub

    Private Sub chSiteArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSiteArt.CheckedChanged

        ' "All articles" selects the neutral movement option; IzvrsiPrikaz also blanks the
        ' movement code when this box is checked.
        If chSiteArt.Checked = True Then optBezOglProm.Checked = True

    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        ' Returns a fixed array of eight menu keys for the left menu, in display order.
        Return ({"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"})

    End Function

End Class
