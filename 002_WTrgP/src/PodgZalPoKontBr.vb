''' <summary>
''' Builds a parameter screen, fills its defaults on load, and on display turns the checked controls
''' into DaNe, KojaZaliha, KojaCena and Podreduvanje values that it passes, along with the text
''' fields, to IzvMater.TekZalKontrBr. The layout depends on the KojaFirma, TekZalPoslNabC and
''' PocnuvaSo settings, which are read once when the form is created. NacrtajEkran places the
''' controls, and DrugoLoad then sets their texts, fonts, defaults and positions. The Validated
''' handlers keep txtOrgEd, txtGOrgEd and the checked items of lstOrgEd mutually exclusive.
''' VidiKoiOE reads those three inputs in that priority order just before the report call and stores
''' the result in KoiOE.
''' </summary>
Public Class PodgZalPoKontBr

    ''' <summary>
    ''' A value of "D" adds the rbPoslNab radio button to the price group, which IzvrsiPrikaz maps
    ''' to KojaCena.NabCena.
    ''' </summary>
    Private TekZalPoslNabC As String = TekParam.ZemiStr("TekzalPoslNabC")
    ''' <summary>
    ''' Trimmed before the comparisons with "PODR". That value drops the price group and four
    ''' display checkboxes plus chUL, and adds chZalOdIzmRok instead.
    ''' </summary>
    Private KojaFirma As String = TekParam.ZemiStr("KojaFirma").Trim
    ''' <summary>
    ''' Written only by VidiKoiOE. If the group lookup there fails, it keeps whatever value an
    ''' earlier display left in it.
    ''' </summary>
    Private KoiOE As String
    ''' <summary>
    ''' A value of "D" adds chPocnuvaSo and txtKolkuMesta to the right panel. It also lets
    ''' txtPodg_Validated tick chPocnuvaSo automatically.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ZalPoKontrBr"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Controls are placed in call order: the left panel first, then the right panel with its
        ' two tabs. Each Zavrsi call closes the group opened by the matching Nov call.
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("datum", 10, lblDatum, txtDatum)
        DodPoleMe("prazen", 10, lblDanok, chDanok)

        ZavrsiNovBezGroup()
        ' For "PODR" the price group is never built, so its radio buttons are not placed. The
        ' price then follows rbKatal, which DrugoLoad checks.
        If KojaFirma <> "PODR" Then
            NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
            DodPoleRadio("p-katal_cena", rbKatal)
            DodPoleRadio("p-pros_nabc", rbNabCena)
            If TekZalPoslNabC = "D" Then
                DodPoleRadio("p-posl_nab", rbPoslNab)
            End If
            ' Each price-title radio button is added only when its configured title is non-blank.
            ' DrugoLoad later copies the title into the button's text.
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", rbCenaSpe)
            End If
            ZavrsiGroupRadio(190)
        End If


        ' Exactly one of these five options is checked. IzvrsiPrikaz maps them to KojaZaliha, with
        ' optNeg as the fallback branch.
        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)


        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 572)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroupCheckBox(grboxPrikazi, MojTabOsnoven, "p-prik")
        If KojaFirma <> "PODR" Then
            DodPoleCheckBox("sto", chPrikVredn)
            DodPoleCheckBox("p-pak", chPrikPakuv)
            DodPoleCheckBox("tezina", chPrikTezina)
            DodPoleCheckBox(AltIm.NajdiOpcImeMaska("kolkubrand"), chUL)
            DodPoleCheckBox("Lokacija", chPrikLok)
        Else
            'postoi samo vo podr
            DodPoleCheckBox("p-zal_odizmrok", chZalOdIzmRok)
        End If
        DodPoleCheckBox("p-prikiskl", chPrikIskl)

        ZavrsiGroupCheckBox(190)
        ' Pulls the display group up by 10 so the following untitled fields start closer to it.
        grboxPrikazi.Top -= 10
        NovBezGroup()
        DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
        NadoluTekMe(1.6)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)


        ' chPocnuvaSo and the digit-count field below are placed only when PocnuvaSo is "D".
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        If PocnuvaSo = "D" Then
            DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If

        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)

        ' lstPodr holds the sort choices filled by PopolniListi. IzvrsiPrikaz reads only its
        ' SelectedIndex.
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)


        DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)

        ZavrsiNovBezGroup()

        ' The second tab holds the article range, the five extra article fields and txtSifZbiren.
        ' All of them are passed as plain text.
        NovTabEden("meni-art", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroup(grboxSelect, "prazen")
        DodPoleOpis("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiGroup(390)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        ' A non-empty restriction fixes txtOrgEd and locks both text boxes. lstOrgEd_Validated
        ' also stops clearing them in that case.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            Else
                ' Only one box receives a default: DefOrg first, then DefGrOrg, else "1". For
                ' example, DefOrg empty and DefGrOrg "5" gives txtGOrgEd "5", so VidiKoiOE
                ' resolves the group.
                If TekParam.DefGrOrg <> "" Then txtGOrgEd.Text = TekParam.DefGrOrg Else txtOrgEd.Text = "1"
            End If
        End If


        optNeNula.Checked = True
        chStavki.Checked = True
        chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")

        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        ' The date field stays hidden until chNaDatum is checked (see
        ' chNaDatum_CheckStateChanged).
        txtDatum.Visible = False
        lblDatum.Visible = False

        PopolniListi()
        chLok.Text = resTek.GetStrRob("p-kontra")

        rbKatal.Font = New Font(TekProm.fontTek, 10)
        rbKatal.Checked = True
        rbCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Font(TekProm.fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Font(TekProm.fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe
        ' chLok stays hidden until txtLok_Validated finds a location entered.
        chLok.Visible = False
        grboxKojaCena.Top -= 10
        If KojaFirma <> "PODR" Then
            ' Moves the stock group to the right of the price group. For example, a Left of 0 with
            ' a price group at Left 5 and Width 190 becomes 195.
            grboxKoiArt.Left += grboxKojaCena.Left + grboxKojaCena.Width
            grboxKoiArt.Top = grboxKojaCena.Top
        End If

        chPrikIskl.Checked = True
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        ' Matches the "6" default that IzvrsiPrikaz uses when chPocnuvaSo is unchecked.
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        chPrikVredn.Checked = True
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60

        chSiteArt.Text = resTek.GetStrRob("p-site_art")
        ' Renaming must come after the layout has created the controls. Anything that looks
        ' controls up by Name sees these short names.
        IminjataPostavi()

        ' chNaDatum is unchecked at this point unless something earlier checked it, so normally
        ' the "p-stavki" text is applied.
        If chNaDatum.Checked = False Then
            chStavki.Text = resTek.GetStrRob("p-stavki")
        Else
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
        End If

        ' Only hides rbNabCena. rbKatal is already checked above, so the price choice stays with
        ' the catalogue option.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            rbNabCena.Checked = False
            rbNabCena.Visible = False
        End If

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Runs separately from DrugoLoad and puts the default brand code into txtBrandOd.
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Assigns fixed short Name values. Any code that finds these controls by Name depends on these
    ''' exact strings.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chDanok.Name = "cDanok"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optNula.Name = "oNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        chNaDatum.Name = "cNaDatum"
        txtTar.Name = "tTar"
        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        chPrikIskl.Name = "cPrikIskl"
        chPrikVredn.Name = "cPrikVredn"
        chPrikPakuv.Name = "cPrikPakuv"
        chPrikTezina.Name = "cPrikTezina"
        chPrikLok.Name = "cPrikLok"
        chUL.Name = "cUL"
        rbKatal.Name = "oKatal"
        rbNPSCena.Name = "oNPSCena"
        rbNabCena.Name = "oNabCena"
        rbPoslNab.Name = "oPoslNab"
        rbCenaNsl1.Name = "oCenaNsl1"
        rbCenaNsl2.Name = "oCenaNsl2"
        rbCenaNsl3.Name = "oCenaNsl3"
        rbCenaSpe.Name = "oCenaSpe"
        txtKolkuMesta.Name = "tKolkuMesta"
        grboxKojaCena.Name = "gKojaCena"
        chSiteArt.Name = "cSiteArt"
        chZalOdIzmRok.Name = "cZalOdIzmRok"
        lstPodr.Name = "lPodr"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the group field rather than txtOrgEd, which
        ' DrugoLoad focuses first.
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Private Sub PopolniListi()

        ' Entry order matters because IzvrsiPrikaz maps SelectedIndex 0, 1 and 2 to PoSifra, PoIme
        ' and PoDatum. Reordering these Add calls changes the sort sent to the report.
        Dim lst As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)


        With lst
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(resTek.GetStrRob("kontr-broj"), "rok"))

        End With

        With lstPodr
            ' DisplayMember and ValueMember name the getIme and getKod members of ArrListBox. They
            ' must match those member names exactly.
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Each local starts at the value sent when its control is untouched. The checks below
        ' override only the differing cases.
        Dim KojPoredok As Podreduvanje = Podreduvanje.PoSifra
        Dim KojaZal As KojaZaliha = KojaZaliha.Negativni
        ' ImaZb is never changed below, so it is always passed as DaNe.Ne.
        Dim ImaZb As DaNe = DaNe.Ne
        Dim ImaSlog As DaNe = DaNe.Ne
        Dim PrikVredn As DaNe = DaNe.Da
        Dim PrikPak As DaNe = DaNe.Ne
        Dim PrikTez As DaNe = DaNe.Ne
        Dim PrikLok As DaNe = DaNe.Ne
        Dim TipCena As KojaCena = KojaCena.Osnovna

        Dim PrikDanok As DaNe = DaNe.Da
        Dim PrikIskl As DaNe = DaNe.Da
        Dim PrikSite As DaNe = DaNe.Ne
        Dim KolkuMesta As String = "6"
        Dim UL As DaNe = DaNe.Ne

        Dim OEC As Boolean = lstOrgEd.DaliECekirano
        Dim StavkiSoZb As DaNe = DaNe.Da

        Dim PrikZalRok As DaNe = DaNe.Ne

        If chSiteArt.Checked = True Then
            PrikSite = DaNe.Da
        End If
        ' Only Unchecked turns tax off; an Indeterminate state still sends DaNe.Da.
        If chDanok.CheckState = CheckState.Unchecked Then
            PrikDanok = DaNe.Ne
        End If
        ' Index 0, or -1 when nothing is selected, keeps PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            KojPoredok = Podreduvanje.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            KojPoredok = Podreduvanje.PoDatum
        End If
        If chZalOdIzmRok.Checked = True Then
            PrikZalRok = DaNe.Da
        End If

        ' The branches run in order and the first checked option wins. When none of the first four
        ' is checked, the result is Negativni.
        If optSite.Checked = True Then
            KojaZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = True Then
            KojaZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = True Then
            KojaZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = True Then
            KojaZal = KojaZaliha.Nula
        Else
            KojaZal = KojaZaliha.Negativni
        End If


        ' With rbKatal checked, or no price radio checked at all, TipCena stays KojaCena.Osnovna.
        If rbNabCena.Checked = True Then
            TipCena = KojaCena.NNabCena
        ElseIf rbPoslNab.Checked = True Then
            TipCena = KojaCena.NabCena
        ElseIf rbCenaNsl1.Checked = True Then
            TipCena = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = True Then
            TipCena = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = True Then
            TipCena = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = True Then
            TipCena = KojaCena.SpeCena
        End If

        ' Only the Checked state counts here, unlike the Checked-property tests used for the other
        ' boxes.
        If chPrikPakuv.CheckState = CheckState.Checked Then
            PrikPak = DaNe.Da
        End If
        If chPrikTezina.CheckState = CheckState.Checked Then
            PrikTez = DaNe.Da
        End If

        If chPrikIskl.Checked = False Then
            PrikIskl = DaNe.Ne
        End If

        If chPrikVredn.Checked = False Then
            PrikVredn = DaNe.Ne
        End If

        If chPrikLok.Checked = True Then
            PrikLok = DaNe.Da
        End If

        If chStavki.Checked = False Then
            StavkiSoZb = DaNe.Ne
        End If

        If chUL.CheckState = CheckState.Checked Then
            UL = DaNe.Da
        End If

        ' The digit count is sent as typed, with no numeric check. Without chPocnuvaSo the default
        ' "6" is sent.
        If chPocnuvaSo.Checked = True Then
            ImaSlog = DaNe.Da
            KolkuMesta = txtKolkuMesta.Text
        End If

        ' An empty string means no date filter. Otherwise the date is formatted by ToString with
        ' the current culture settings.
        Dim PoDatumS As String = ""

        If chNaDatum.Checked = True Then
            PoDatumS = txtDatum.Value.ToString
        End If

        ' Must run before the report call so that KoiOE reflects the current OrgEd inputs rather
        ' than a previous run.
        VidiKoiOE()
        ' Arguments are positional, so their order must match the parameter list of
        ' IzvMater.TekZalKontrBr exactly.
        IzvMater.TekZalKontrBr(KadeIzv, KoiOE, KojPoredok, KojaZal, _
        txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, _
        StavkiSoZb, TipCena, txtBrandOd.Text, txtSifZbiren.Text, UL, ImaZb, PrikPak, PrikTez, PrikIskl, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
                         txtDrugo4.Text, txtDrugo5.Text, PrikVredn, ImaSlog, KolkuMesta, PrikSite, PrikLok, PoDatumS, PrikDanok, PrikZalRok)

    End Sub

    ' Vo ovaa proc se postavuva KoiOE
    Private Sub VidiKoiOE()

        ' Ih zema OE po sledniot redosled:
        ' 1. po OrgEd
        ' 2. po GOrgED vleguva vo baza
        ' 3. gledaj sto e cekirano

        If txtOrgEd.Text.Trim <> "" Then
            ' A direct OrgEd entry wins outright, and the group and list are then ignored.
            KoiOE = txtOrgEd.Text.Trim
            Exit Sub
        End If

        If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim oGrupi As New BazaGrOrg

            ' If Podigni returns False, KoiOE is left unchanged. The sub still exits, so the
            ' checked list is not used as a fallback.
            If oGrupi.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = True Then
                KoiOE = oGrupi.DajNizaOrgEd
            End If

            Exit Sub

        End If

        ' Last resort: whatever lstOrgEd.DajCekirani returns for the checked items, which may be
        ' empty when nothing is checked.
        KoiOE = lstOrgEd.DajCekirani()

    End Sub

    ''' <summary>
    ''' Clearing the group box and the list when a unit is entered keeps VidiKoiOE from mixing
    ''' inputs.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' This test is not trimmed, so a value of only spaces still clears txtOrgEd and the list.
        ' VidiKoiOE then ignores that spaces-only group.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Checking shows the date, chPrikVredn and the price group. Unchecking hides the date and
    ''' shows the chPocnuvaSo controls. In both cases chStavki gets the matching caption.
    ''' </summary>
    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        If chNaDatum.CheckState = CheckState.Checked Then

            txtDatum.Visible = True
            lblDatum.Visible = True
            chPrikVredn.Visible = True
            grboxKojaCena.Visible = True
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True
            chStavki.Text = resTek.GetStrRob("p-stavki")
        End If
    End Sub

    ''' <summary>
    ''' chLok is shown only while a location is entered.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ' When DrugoLoad has locked the text boxes by a restriction, checking list items does not
        ' clear them.
        If lstOrgEd.DaliECekirano = True AndAlso Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" Then
            ' A subgroup shorter than six characters ticks chPocnuvaSo. For example, "12" ticks it
            ' and "123456" does not, but only when PocnuvaSo is "D".
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then
                    chPocnuvaSo.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the left-menu codes for this screen. The first entry is an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {
                        "",
                        "a-pregorg",
                        "a-pregart",
                        "a-kartart",
                        "a-pregtipdok",
                        "a-analmatdok",
                        "a-ispfakt",
                        "a-kalk",
                        "h-F8p",
                        "h-F11",
                        "h-F12"}

    End Function

End Class
